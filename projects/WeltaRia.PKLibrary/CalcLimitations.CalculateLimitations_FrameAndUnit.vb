' Runs a fixed series of independent product-rule checks over the configured windows in
' common.Windows and, for the mull-related rules, over the windows of the optional sub-mull group
' oSMG. Each check adds a limitation message when its rule fires, with a severity of hard, soft,
' sizing-overrideable or manufacturer note. Most checks follow one pattern: clear a Boolean flag,
' scan the windows with GetQuestionCurrentBackEndValue or the CC_ predicates, then add one message
' if the flag was set, so a message appears at most once however many windows match. The only
' dependency between checks is that the corner stop-profile flag decides whether the two
' direct-set stop-profile checks after it run. Several checks judge the whole line by its first
' window, so common.Windows is expected to hold at least one entry.
Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

    ''' <summary>
    ''' oSMG may be Nothing, and then every check that walks the sub-mull group's windows is
    ''' skipped. strOverrideSize is ByRef and is only forwarded to the sizing-overrideable call, so
    ''' whatever that call assigns reaches this method's caller.
    ''' </summary>
    Private Sub CalculateLimitations_FrameAndUnit(common As VSACommon, oSMG As MullHelpers.SubMullGroup, ByRef strOverrideSize As String)

        Dim sMessage As String

        Dim bLimitationTriggered As Boolean
        bLimitationTriggered = False

        'For VL Collection
        Dim sSeries As String
        ' The series is taken from the first window only, and every series-specific check below
        ' applies that one value to all windows in the line.
        sSeries = common.Windows(0).SeriesName.ToString()

        'VistaLuxe AL
        bLimitationTriggered = False
        If sSeries = "VistaLuxe Collection AL" Then
            bLimitationTriggered = True
        End If
        If bLimitationTriggered = True Then
            AddWindowLimitation_ManufacturerNote("VistaLuxe AL has been provided only as a means of communicating desired sizes and options.  Unit images " _
          & "and offsets from this configuration should not be used as actual.  Please reference shop drawings for exact details.", common)
        End If

        'Replacement Units Complete Unit Approval
        bLimitationTriggered = False
        Dim sReplacementItem As String
        ' The loop does not exit early, but the result is the same: one window whose replacement
        ' item is exactly "Complete Unit" is enough to raise the approval message.
        For iCount As Integer = 0 To common.Windows.Count - 1
            sReplacementItem = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Replacement Item")
            If sReplacementItem = "Complete Unit" Then
                bLimitationTriggered = True
            End If
        Next
        If bLimitationTriggered = True Then
            sMessage = "A Service Request where the replacement item is a Complete Unit needs to be approved."
            AddWindowLimitation_Sizing_Overrideable(sMessage, common, strOverrideSize)
        End If

        'Milenix will not manufacture Pivot Door units in 2019
        bLimitationTriggered = False
        ' Both the library object and its quote are checked for Nothing first, so a line with no
        ' quote skips the price-book check instead of throwing.
        If Not common.LibraryObject Is Nothing Then
            If Not common.LibraryObject.Quote Is Nothing Then
                If common.LibraryObject.Quote.PriceBook = PKLibrary.ePricebook.Pricebook2019 Then
                    ' Every window is scanned, and the flag is set by any pivot door outside the
                    ' excluded series. A pivot door of that series alone does not trigger the
                    ' message.
                    For iWinCount As Integer = 0 To common.Windows.Count - 1
                        If CC_IsPivotDoor(common.Windows(iWinCount)) Then
                            If Not CC_IsVistaLuxeAL(common.Windows(iWinCount)) Then 'VLAL does not have this limitation
                                bLimitationTriggered = True
                            End If
                        End If
                    Next
                End If
            End If
        End If
        If bLimitationTriggered = True Then
            AddWindowLimitation_Hard("Pivot Doors are not available in the 2019 Pricing book.  Please select the 2020 Pricing book.", common)
        End If

        'Manufacturing Location cannot be 'Unknown'
        Dim sManLoc As String
        bLimitationTriggered = False
        For iCount As Integer = 0 To common.Windows.Count - 1
            ' The value is read from the "Internal Use" question group and must equal "Unknown"
            ' exactly. Any single window with that value blocks the whole line with a hard
            ' limitation.
            sManLoc = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Internal Use", "Manufacturing Location")
            If sManLoc = "Unknown" Then
                bLimitationTriggered = True
            End If
        Next
        If bLimitationTriggered = True Then
            AddWindowLimitation_Hard("A manufacturing location could not be determined, a selection other than 'Unknown' must be taken.", common)
        End If

        Dim bSillMTT As Boolean
        Dim bNonSillMTT As Boolean
        Dim sHinging As String
        bSillMTT = False
        bNonSillMTT = False
        ' bSillMTT and bNonSillMTT are separate flags so that the soft note fires only when both
        ' kinds of tilt-turn hardware appear in the same line.
        If sSeries = "Teutonic Series" Then
            For iCount As Integer = 0 To common.Windows.Count - 1
                If CC_IsTiltTurn(common.Windows(iCount)) Then
                    sHinging = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Hinging")
                    ' Hinging codes not listed in either Case set neither flag. For example, a
                    ' line with one "SMTNL" unit and one "TNR" unit sets both flags and gets the
                    ' note, while two "SMTNL" units do not.
                    Select Case sHinging
                        Case "SMTNL", "SMTNR"
                            bSillMTT = True
                        Case "TNL", "TNR", "IL", "IR", "VH"
                            bNonSillMTT = True
                    End Select
                End If
            Next
        End If
        If bSillMTT = True And bNonSillMTT = True Then
            AddWindowLimitation_Soft("Note: There is a mix of Tilt-Turn units with sill mounted and non-sill mounted hardware.  Please confirm the selections.", common)
        End If

        'Milenix recommends selecting the #1117 Vintage..for Grommet-less frame nosing

        sMessage = ""
        bLimitationTriggered = False
        If sSeries = "Ultra Series" Then
            ' Field-service status is taken from the first window. When it is a field-service
            ' line, the vintage recommendation is skipped for all windows.
            If CC_IsFieldService(common.Windows(0)) = False Then
                For iCount As Integer = 0 To common.Windows.Count - 1
                    ' Only hung-type units pass this filter, and of those only complete units
                    ' whose model text contains either of the two listed substrings go on to the
                    ' vintage check.
                    If CC_IsDoubleHung(common.Windows(iCount)) = True Or CC_IsSingleHung(common.Windows(iCount)) = True Or CC_IsDoubleSingleHungStudio(common.Windows(iCount)) = True Or CC_IsDoubleHungBay(common.Windows(iCount)) = True Or CC_IsSingleHungBay(common.Windows(iCount)) = True Then
                        Dim sUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Unit Type")
                        If sUnitType = "Complete Unit" Then
                            Dim sModel As String
                            sModel = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Model")
                            If sModel.Contains("Traditional") Or sModel.Contains("Sterling") Then
                                Dim sUnitVintage As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Vintage")
                                ' An empty vintage never triggers the note, so units with no
                                ' vintage answer are left alone. Any other value except "#1117"
                                ' sets the flag.
                                If sUnitVintage <> "#1117" And sUnitVintage <> "" Then
                                    bLimitationTriggered = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If
        If bLimitationTriggered = True Then
            AddWindowLimitation_ManufacturerNote("Milenix recommends selecting the #1117 Vintage for a grommet-less frame nosing.  Please reference Product Bulletin #821 dated 11/3/2017 for additional information.", common)
        End If

        'VistaLuxe:
        bLimitationTriggered = False
        Dim bDoorSillTrigger As Boolean = False
        Dim bFoldDoorTrigger As Boolean = False
        If sSeries = "VistaLuxe Collection" Then
            If CC_IsFieldService(common.Windows(0)) = False Then
                For iCount As Integer = 0 To common.Windows.Count - 1
                    ' The floor-sill answer belongs to the window's parent wrapping, not the
                    ' window itself. It is read for every window even though only the non-door
                    ' branches use it.
                    Dim sSillVintage As String = GetQuestionCurrentBackEndValue(common.Windows(iCount).ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)")
                    Dim sUnitVintage As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Vintage")
                    Dim sFrameType As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Frame Type")
                    ' The rules split on the server the user is on. Outside the dev and test
                    ' servers, the #618 and #719 checks apply. On either of those servers, both
                    ' doors and non-doors are checked against #121 instead.
                    If Not CC_IsUserOnDevServer(common.Windows(iCount)) And Not CC_IsUserOnTestServer(common.Windows(iCount)) Then
                        If CC_IsExteriorDoor(common.Windows(iCount)) Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Unit Type")
                            If sUnitType = "Complete Unit" Then
                                Dim sOperation As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Operation")
                                If sOperation = "Inswing" Then
                                    ' Only complete inswing exterior doors with a non-empty
                                    ' vintage other than "#618" set the door-sill/nosing flag.
                                    If sUnitVintage <> "#618" And sUnitVintage <> "" Then
                                        bLimitationTriggered = True
                                    End If
                                End If
                            End If
                        Else
                            ' A non-door unit is flagged when its wrapping's floor-sill answer
                            ' contains "Inswing" and its vintage is neither empty nor "#719".
                            If sSillVintage.Contains("Inswing") Then
                                If sUnitVintage <> "#719" And sUnitVintage <> "" Then
                                    bDoorSillTrigger = True
                                End If
                            End If
                        End If
                    Else
                        ' On the dev or test server, swinging-door transoms are grouped with
                        ' exterior doors, so a complete-unit transom with a vintage other than
                        ' "#121" also sets the flag.
                        If CC_IsExteriorDoor(common.Windows(iCount)) Or CC_IsSwingingDoorTransom(common.Windows(iCount)) Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Unit Type")
                            If sUnitType = "Complete Unit" Then
                                If sUnitVintage <> "#121" And sUnitVintage <> "" Then
                                    bFoldDoorTrigger = True
                                End If
                            End If
                        Else
                            ' Here a floor-sill answer containing either "Inswing" or "Outswing"
                            ' qualifies, unlike the other branch, which looks only for "Inswing".
                            If sSillVintage.Contains("Inswing") Or sSillVintage.Contains("Outswing") Then
                                If sUnitVintage <> "#121" And sUnitVintage <> "" Then
                                    bFoldDoorTrigger = True
                                End If
                            End If
                        End If

                    End If
                Next
            End If
        End If

        ' The three VistaLuxe flags are reported separately, so one line can receive up to three
        ' vintage notes.
        If bLimitationTriggered = True Then
            AddWindowLimitation_ManufacturerNote("Milenix recommends selecting the #618 Vintage for revised Door Sill/Nosing.  Please reference Product Bulletin #854 dated 6/8/2018 for additional information.", common)
        End If
        If bDoorSillTrigger = True Then
            AddWindowLimitation_ManufacturerNote("Milenix recommends selecting the #719 Vintage for revised Window Floor Sill/Nosing/Filler.", common)
        End If
        If bFoldDoorTrigger = True Then
            AddWindowLimitation_ManufacturerNote("Milenix recommends selecting the #121 Vintage for the newest Unit Profiles.", common)
        End If

        'Lift and Slide and Folding door/Window - Installation message
        Dim bInstallTrigger As Boolean
        bInstallTrigger = False
        ' The loop stops at the first folding or lift-and-slide unit, because one such unit is
        ' enough for the installation note.
        For iCount As Integer = 0 To common.Windows.Count - 1
            If CC_IsFoldingDoorOrWindow(common.Windows(iCount)) = True Or CC_IsLiftandSlide(common.Windows(iCount)) Then
                bInstallTrigger = True
                Exit For
            End If
        Next
        If bInstallTrigger = True Then
            AddWindowLimitation_ManufacturerNote("Failure to install this unit as recommended may void the warranty.  Installation assistance is available for this product. Contact a Milenix sales representative for details.", common)
        End If

        'Emergency Escape
        Dim bisFrenchCasement As Boolean
        bLimitationTriggered = False
        bisFrenchCasement = False
        ' The loop stops at the first window that meets the egress rule, so only that window
        ' decides which of the two wordings is used.
        For iCount As Integer = 0 To common.Windows.Count - 1
            If CC_MeetsMilenixEgress(common.Windows(iCount)) Then
                bLimitationTriggered = True
                If CC_IsFrenchCasement(common.Windows(iCount)) Then
                    bisFrenchCasement = True
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next
        ' For example, if window 1 meets egress and is not a French casement, and window 2 meets
        ' egress and is a French casement, the loop stops at window 1 and the shorter message is
        ' added.
        If bLimitationTriggered = True Then
            If bisFrenchCasement = False Then
                AddWindowLimitation_ManufacturerNote("Opening(s) designated by a circled 'E' meet most national building codes for emergency escape and rescue requirements.  Check local codes for product compliance for desired application.", common)
            Else
                AddWindowLimitation_ManufacturerNote("Opening(s) designated by a circled 'E' meet most national building codes for emergency escape and rescue requirements.  Clear opening is based on 1 sash opening.  2 sash open may or may not be considered as an acceptable emergency escape and rescue opening per the local building inspector.  Check local codes for product compliance for desired application.", common)
            End If
        End If

        'Heritage:
        'transome 1/4 down
        Dim fFrameWidthDblHung As Single
        Dim fFrameWidthTransome As Single
        Dim oDimension As Dimension
        fFrameWidthDblHung = 0
        fFrameWidthTransome = 0
        oDimension = Nothing
        ' A qualifying door or transom later in the list overwrites the width kept from an earlier
        ' one. Only the last match of each kind is compared.
        For i As Integer = 0 To common.Windows.Count - 1

            Select Case common.Windows(i).ProductType
                Case ProductTypes.DoorInswing, ProductTypes.DoorPatioInswing, ProductTypes.DoorFrenchInswing, ProductTypes.DoorSideLite, ProductTypes.DoorTall, ProductTypes.DoorTop, ProductTypes.DoorSideLiteTall, ProductTypes.DoorSideLiteTop, ProductTypes.DoorTallTop, ProductTypes.DoorSideLiteTallTop
                    ' Among the door product types, only Heritage-series units whose Operation is
                    ' "Inswing" supply the door width.
                    If GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Operation") = "Inswing" And common.Windows(i).SeriesName = "Heritage Series" Then
                        fFrameWidthDblHung = common.Windows(i).Width

                    End If

                Case ProductTypes.DoorTransome
                    ' A transom counts only when its ProductConfiguration equals 3 and its series
                    ' matches. oDimension is filled here but not read by the comparison below.
                    If common.Windows(i).ProductConfiguration = 3 And common.Windows(i).SeriesName = "Heritage Series" Then
                        fFrameWidthTransome = common.Windows(i).Width
                        oDimension = common.Windows(i).Dimensions("Frame Width")
                    End If

            End Select

        Next

        ' A width of 0 means nothing matched, so the check runs only when both a door and a
        ' transom were found.
        If fFrameWidthDblHung <> 0 And fFrameWidthTransome <> 0 Then
            ' The difference must be exactly 0.25. For example, a 36 door with a 35.75 transom
            ' gives 0.25 and no note, while a 36 door with a 36 transom gives 0 and the note is
            ' added.
            If Math.Abs(fFrameWidthDblHung - fFrameWidthTransome) <> 0.25 Then
                AddWindowLimitation_ManufacturerNote("Heritage Series Inswing Door Transoms are downsized 1/4"" from the corresponding door.  Please confirm the transom size.", common)

            End If
        End If

        'Heritage:
        'transome 5 1/2 down
        Dim fFrameWidthTransome2 As Single
        Dim fFrameWidthDblHung2 As Single


        Dim oDimension2 As Dimension
        fFrameWidthTransome2 = 0
        fFrameWidthDblHung2 = 0
        oDimension2 = Nothing
        ' fFrameWidthTransome2 receives the double-hung width and fFrameWidthDblHung2 receives the
        ' transom width. Only the absolute difference is compared, so this naming does not change
        ' the result.
        For i As Integer = 0 To common.Windows.Count - 1

            Select Case common.Windows(i).ProductType
                Case ProductTypes.DoubleHung, ProductTypes.DoubleHungBay
                    ' Among double-hung and double-hung bay units, only a Heritage unit whose
                    ' model is exactly "Old World Classic" supplies a width. As before, the last
                    ' match wins.
                    If GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Model") = "Old World Classic" And common.Windows(i).SeriesName = "Heritage Series" Then
                        fFrameWidthTransome2 = common.Windows(i).Width

                    End If

                Case ProductTypes.Transome
                    If common.Windows(i).ProductConfiguration = 3 And common.Windows(i).SeriesName = "Heritage Series" Then
                        fFrameWidthDblHung2 = common.Windows(i).Width
                        oDimension2 = common.Windows(i).Dimensions("Frame Width")
                    End If

            End Select

        Next


        If fFrameWidthTransome2 <> 0 And fFrameWidthDblHung2 <> 0 Then
            ' The difference must be exactly 5.5. For example, a 36 double hung with a 30.5
            ' transom gives 5.5 and no note, while a 36 double hung with a 31 transom gives 5 and
            ' the note is added.
            If Math.Abs(fFrameWidthTransome2 - fFrameWidthDblHung2) <> 5.5 Then
                AddWindowLimitation_ManufacturerNote("Heritage Series Old World Classic Transoms are downsized 5-1/2"" from the corresponding double hung.  Please confirm the transom size.", common)

            End If
        End If

        'Stop Profile Mixing
        bLimitationTriggered = False
        ' This check pairs each right-side corner unit in the sub-mull group with every left-side
        ' corner unit in the same windowset. Units with boxed corner mulls are excluded on both
        ' sides.
        If Not oSMG Is Nothing Then
            For Each oWin As AWindow In oSMG.WIDs
                If CC_IsCornerOnRightSide(oWin) Then
                    If CC_IsBoxedCornerMull(oWin) = False Then
                        Dim sMyValue As String
                        Dim sOtherValue As String
                        sMyValue = GetQuestionCurrentBackEndValue(oWin, "Unit", "Stop Profile")
                        ' The candidate windows come from the whole parent windowset, not just
                        ' oSMG. The identity test skips the window being compared against itself.
                        For Each oWin2 As Window In oWin.ParentWindowset.Windows
                            If oWin Is oWin2 = False Then
                                If CC_IsCornerOnLeftSide(oWin2) Then
                                    If CC_IsBoxedCornerMull(oWin2) = False Then
                                        sOtherValue = GetQuestionCurrentBackEndValue(oWin2, "Unit", "Stop Profile")
                                        ' A single pair whose stop-profile answers differ is
                                        ' enough for the hard limitation.
                                        If sMyValue <> sOtherValue Then
                                            bLimitationTriggered = True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            If bLimitationTriggered = True Then
                AddWindowLimitation_Hard("Mixing of Stop Profiles is not available on Corner Unit(s) that share the same corner.", common)
            End If
        End If


        ' These checks run only when the corner mismatch did not fire. This is why
        ' bLimitationTriggered is not cleared after the corner check: its value is deliberately
        ' carried into both checks below.
        If bLimitationTriggered = False And Not oSMG Is Nothing Then
            Dim bVLDS_1Piece As Boolean = False
            Dim bVLDS_2Piece As Boolean = False
            For Each oWin As AWindow In oSMG.WIDs
                If CC_IsVistaLuxeDirectSet(oWin) Then
                    If CC_IsComplementaryProducts(oWin) = False Then
                        Dim sStopProfile As String
                        sStopProfile = GetQuestionCurrentBackEndValue(oWin, "Unit", "Stop Profile")
                        ' Stop-profile values other than the two listed set neither flag. The note
                        ' needs at least one one-piece unit and one two-piece unit among the
                        ' group's direct-set, non-complementary windows.
                        Select Case sStopProfile
                            Case "Square"
                                bVLDS_1Piece = True
                            Case "Square (2 Piece)"
                                bVLDS_2Piece = True
                        End Select
                    End If
                End If
            Next

            If bVLDS_1Piece = True And bVLDS_2Piece = True Then
                AddWindowLimitation_ManufacturerNote("VistaLuxe Direct Set Unit(s) with 1 Piece Stops have been mulled to VistaLuxe Direct Set Unit(s) with 2 Piece Stops.  Please confirm the mixing of Unit(s)/Stop Profile(s).", common)
            End If
        End If

        'Ultra Series Direct Set Mixing Unit(s)/Stop Profile(s)
        If bLimitationTriggered = False And Not oSMG Is Nothing Then
            Dim bUL_1Piece As Boolean = False
            Dim bUL_2Piece As Boolean = False
            For Each oWin As AWindow In oSMG.WIDs
                If CC_IsUltra(oWin) Then
                    If CC_IsDirectSet(oWin) Then
                        Dim sStopProfile As String
                        sStopProfile = GetQuestionCurrentBackEndValue(oWin, "Unit", "Stop Profile")
                        ' For this series, "Beveled" and "Square" both count as one-piece, and
                        ' their "(2 Piece)" forms count as two-piece. For example, mixing
                        ' "Beveled" with "Square (2 Piece)" raises the note, while mixing
                        ' "Beveled" with "Square" does not.
                        Select Case sStopProfile
                            Case "Beveled"
                                bUL_1Piece = True
                            Case "Beveled (2 Piece)"
                                bUL_2Piece = True
                            Case "Square"
                                bUL_1Piece = True
                            Case "Square (2 Piece)"
                                bUL_2Piece = True
                        End Select
                    End If
                End If
            Next

            If bUL_1Piece = True And bUL_2Piece = True Then
                AddWindowLimitation_ManufacturerNote("Ultra Series Direct Set Unit(s) with 1 Piece Stops have been mulled to Ultra Series Direct Set Unit(s) with 2 Piece Stops.  Please confirm the mixing of Unit(s)/Stop Profile(s).", common)
            End If
        End If


        ' Ticket # 57
        ' VistaLuxe Direct Set rectangular units with a frame size smaller than 12 x 13 will be manufactured with a wood block instead of a vinyl block.


        bLimitationTriggered = False
        Dim bVLDS As Boolean
        Dim bIsMiteredCorner As Boolean
        Dim bIsWoodCore As Boolean

        ' The scan stops at the first window that is a wood-core direct-set unit, is not mitered,
        ' and has Shape equal to 1. One such window is enough for the note.
        For iCount As Integer = 0 To common.Windows.Count - 1
            bVLDS = CC_IsVistaLuxeDirectSet(common.Windows(iCount))
            bIsMiteredCorner = CC_IsMiteredCorner(common.Windows(iCount))
            bIsWoodCore = CC_IsVistaLuxeWoodCore(common.Windows(iCount))

            If bIsWoodCore = True And bVLDS = True And Not bIsMiteredCorner And common.Windows(iCount).Shape = 1 Then

                bLimitationTriggered = True
                Exit For
            End If

        Next


        If bLimitationTriggered = True Then
            AddWindowLimitation_ManufacturerNote("Rectangular Direct Set Units with a Frame Size less than 12"" x 13"" will be made with a Wood Core instead of the standard Vinyl Core.", common)
        End If

        'Replacement Units have several Replacement Prep (Infill) options available, please verify that the desired option is selected.
        bLimitationTriggered = False
        ' The vinyl test is made on the first window only. If it fails, no window is checked for
        ' the replacement-prep note.
        If CC_IsVinyl(common.Windows.Item(0)) Then
            For iCount As Integer = 0 To common.Windows.Count - 1
                Dim sUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Unit Type")
                Dim sModel As String = GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Model")
                If sModel.Contains("Replacement") Then
                    ' The model text must contain "Replacement", and the unit type must be
                    ' "Complete Unit" or "Frame Only". Other unit types, such as sash-only
                    ' entries, do not qualify.
                    If sUnitType = "Complete Unit" Or sUnitType = "Frame Only" Then
                        bLimitationTriggered = True
                        Exit For
                    End If
                End If
            Next
            If bLimitationTriggered Then
                AddWindowLimitation_ManufacturerNote("Replacement Units have several Replacement Prep options available, please verify that the desired option is selected.", common)
            End If
        End If

        'MILENIX or Wooden Windows using mull wizard for complete unit
        Dim bSubUnitLooseSymbol As Boolean = False
        Dim bMarkSubUnit As Boolean = False
        Dim bIsHistorical As Boolean = False
        Dim bIsVintage As Boolean = False

        sMessage = ""
        ' bIsHistorical and bIsVintage are gathered from every window. The loose-sub-unit search,
        ' however, stops scanning once any window yields a "Loose Sub Unit" layer.
        For i As Integer = 0 To common.Windows.Count - 1
            If GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Production") = "Historical" Then
                bIsHistorical = True
            End If

            ' A window counts toward bIsVintage when it has any non-empty vintage answer or is
            ' vinyl. One such window anywhere in the line suppresses the historical sub-unit note.
            If GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Vintage") <> "" Or CC_IsVinyl(common.Windows(i)) Then
                bIsVintage = True
            End If

            ' The window's own render layers are searched first, then its "Slab" sub-units, then
            ' its "Glass" sub-units. Each later search runs only if the earlier ones found no
            ' loose-sub-unit layer.
            If bSubUnitLooseSymbol = False Then

                If Not common.Windows(i).oPC Is Nothing Then
                    If Not common.Windows(i).oPC.oLayers Is Nothing Then
                        For Each oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In common.Windows(i).oPC.oLayers
                            ' Once a matching layer is found, the flag is set but the loop keeps
                            ' going. All remaining layers of this window are still searched for
                            ' "*" dimension lines.
                            If oLayer.sLayerName = "Loose Sub Unit" Then

                                bSubUnitLooseSymbol = True

                                For Each oPrim As Object In oLayer.oPrimes

                                    Dim dDimensionLine1 As ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine
                                    ' TryCast yields Nothing for primitives that are not dimension
                                    ' lines, so those are skipped without an exception.
                                    dDimensionLine1 = TryCast(oPrim, ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine)
                                    If Not dDimensionLine1 Is Nothing Then
                                        ' A dimension line whose text is exactly "*" marks the
                                        ' sub-unit. That sets bMarkSubUnit independently of the
                                        ' historical test below.
                                        If dDimensionLine1.DimensionText = "*" Then
                                            bMarkSubUnit = True
                                        End If
                                    End If

                                Next

                            End If

                        Next

                    End If
                End If

            End If


            If bSubUnitLooseSymbol = False Then

                ' Sub-units of type "Slab" are searched with the same layer-and-primitive logic as
                ' the window itself.
                For Each oWin As Window In CommonConstants.FindSubUnits(common.Windows(i), "Slab")

                    If Not oWin.oPC Is Nothing Then
                        If Not oWin.oPC.oLayers Is Nothing Then
                            For Each oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In oWin.oPC.oLayers
                                If oLayer.sLayerName = "Loose Sub Unit" Then


                                    bSubUnitLooseSymbol = True

                                    For Each oPrim As Object In oLayer.oPrimes

                                        Dim dDimensionLine1 As ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine
                                        dDimensionLine1 = TryCast(oPrim, ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine)
                                        If Not dDimensionLine1 Is Nothing Then
                                            If dDimensionLine1.DimensionText = "*" Then
                                                bMarkSubUnit = True
                                            End If
                                        End If

                                    Next

                                End If

                            Next
                        End If
                    End If

                Next

            End If


            If bSubUnitLooseSymbol = False Then

                ' "Glass" sub-units are the last place searched, and only when neither the window
                ' nor its slab sub-units had a loose-sub-unit layer.
                For Each oWin As Window In CommonConstants.FindSubUnits(common.Windows(i), "Glass")

                    If Not oWin.oPC Is Nothing Then

                        If Not oWin.oPC.oLayers Is Nothing Then

                            For Each oLayer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer In oWin.oPC.oLayers

                                If oLayer.sLayerName = "Loose Sub Unit" Then

                                    bSubUnitLooseSymbol = True

                                    For Each oPrim As Object In oLayer.oPrimes
                                        Dim dDimensionLine1 As ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine
                                        dDimensionLine1 = TryCast(oPrim, ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine)
                                        If Not dDimensionLine1 Is Nothing Then
                                            If dDimensionLine1.DimensionText = "*" Then
                                                bMarkSubUnit = True
                                            End If
                                        End If


                                    Next


                                End If

                            Next
                        End If
                    End If

                Next

            End If

        Next

        ' The historical sub-unit note needs three conditions: a loose-sub-unit layer was found,
        ' the first window is not field service, and some window is historical while no window has
        ' a vintage answer or is vinyl.
        If bSubUnitLooseSymbol = True Then
            If CC_IsFieldService(common.Windows(0)) = False Then
                If bIsHistorical = True And bIsVintage = False Then
                    AddWindowLimitation_ManufacturerNote("Entry of Sub Unit(s) has been provided with the ability to specify a production date but without historical features and options.  Additional information may be needed by Inside Sales in order to accurately determine the proper historical application.  Pricing may vary based upon availability.", common)
                End If
            End If
        End If

        ' The marker note depends only on a "*" dimension line. It does not depend on the
        ' historical or field-service conditions.
        If bMarkSubUnit = True Then
            AddWindowLimitation_ManufacturerNote("Selected Unit(s)/Sub Unit(s) are marked with an ""*"" centered in the Unit/Sub Unit.", common)
        End If

        'Historical Replacement
        bLimitationTriggered = False

        ' Only field-service lines, as judged by the first window, are checked. The scan stops at
        ' the first window whose Production answer is "Historical".
        If CC_IsFieldService(common.Windows(0)) Then
            For iCount As Integer = 0 To common.Windows.Count - 1
                If GetQuestionCurrentBackEndValue(common.Windows(iCount), "Unit", "Production") = "Historical" Then
                    bLimitationTriggered = True
                    Exit For
                End If
            Next
        End If

        If bLimitationTriggered = True Then
            AddWindowLimitation_ManufacturerNote("Milenix reserves the right under warranty to provide a comparable replacement part (all replacement parts will be to standards and/or specifications in effect at the time of claim and not at the time of original manufacture).", common)
        End If

        bLimitationTriggered = False
        'Inswing and Outswing Units cannot be mixed in the same factory/field mull

        If Not oSMG Is Nothing Then
            Dim bInSwing As Boolean = False
            Dim bOutsWing As Boolean = False
            ' Only windows in the sub-mull group are compared. Operation values other than
            ' "Inswing" and "Outswing" are ignored.
            For Each oWin As AWindow In oSMG.WIDs
                Select Case GetQuestionCurrentBackEndValue(oWin, "Unit", "Operation")
                    Case "Inswing"
                        bInSwing = True
                    Case "Outswing"
                        bOutsWing = True
                End Select

            Next
            ' The hard limitation needs at least one inswing unit and at least one outswing unit
            ' in the same group.
            If bInSwing = True And bOutsWing = True Then
                bLimitationTriggered = True
            End If
        End If

        If bLimitationTriggered = True Then
            AddWindowLimitation_Hard("Inswing and Outswing Units cannot be mixed in the same factory/field mull.  Please change the Operation of the units to match or configure on a separate line.", common)
        End If

        bLimitationTriggered = False
        'Inserts are only for Stormguard Combinations

        For i As Integer = 0 To common.Windows.Count - 1
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Unit Type")
            Dim sSubUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Sub Unit Type")
            ' The scan stops at the first window whose unit type is exactly "Combination Only" and
            ' whose sub-unit type contains "Insert".
            If sUnitType = "Combination Only" And sSubUnitType.Contains("Insert") Then
                bLimitationTriggered = True
                Exit For
            End If
        Next

        If bLimitationTriggered = True Then
            AddWindowLimitation_ManufacturerNote("Inserts are only for Stormguard Combinations. Which were sold from year 2000 thru 2019.", common)
        End If

    End Sub

End Class

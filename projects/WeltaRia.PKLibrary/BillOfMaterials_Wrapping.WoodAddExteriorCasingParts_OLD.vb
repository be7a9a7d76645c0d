' Builds the exterior casing, sill nosing and back band parts for a group of mulled windows and
' adds them to common.MultiLevelBOM as one multilevel BOM node. It runs only for the group's first
' window and reads every casing answer from that window's wrapping. From those answers it sets
' flags: casing on all four sides, back band built into the casing profile, special top casing,
' and no-head lap joints. It also finds piece widths and sill-end offsets, and the outermost
' tip-to-tip casing offsets over all windows in the group. It then walks the rotated outline
' segments and calls WoodCreatePartsWithDimensions for each piece, using profiles from
' WoodAddExteriorCasingParts_GetProfile. Finally it may add retaining clips, may mark parts ship
' loose, fills instruction values and strips length-calculation instructions before attaching the
' node.
Imports WeltaRia.PKStringFunctions

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Everything is driven by common.Windows(0): the group lookup, the question answers and the
    ''' window passed to each part builder. The sub returns without adding anything when that window
    ''' is not first in its group or when no outline segments come back.
    ''' </summary>
    Private Sub WoodAddExteriorCasingParts_OLD(ByVal common As WeltaRia.AVSACommon)

        ' Every window in SMG.WIDs is treated as part of one casing outline, so bottom windows,
        ' offsets and segments all come from this group.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))

        ' Only the group's first window builds the casing, so a group of several windows gets one
        ' casing node rather than one per window. IsNot compares by reference, not by value.
        If SMG.WIDs(0) IsNot common.Windows(0) Then Exit Sub

        ' This instruction list is used only for the retaining clip quantity near the end.
        Dim MBOMI As New CommonLibrary.MultilevelBomInstructionList
        ' All answers below come from the Casing-Jambs-Trim section of the first window's
        ' wrapping, so the whole group's casing follows that one wrapping. The later tests compare
        ' these back-end strings exactly or with Contains, so any change in their wording changes
        ' which branch runs.
        Dim strCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strFlatCasingWidth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Flat Casing Width", True)
        Dim strCasingLengthSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True)
        Dim strCasingPlacement As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Casing Placement", True)
        Dim strExtendedHornSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True)
        Dim strCustomExtendedHornSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size", True)
        Dim strSillNosing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)
        Dim strDoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
        Dim strCasingBackerProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Back Band", True)
        Dim strCasingBackerRequired As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)

        ' The series name picks many branches below, including groove types, extra trims, groove
        ' filler handling and clip counting.
        Dim Series As String = common.Windows(0).SeriesName.ToString

        Dim blnSidesandSill As Boolean = False
        ' The sill is cased (casing on all four sides) when the all-sides answer is Yes, when
        ' placement is head, sides and sill, or when a one-window group is a polygon, left
        ' trapezoid or triangle. A two-window triangle group does not qualify through the shape
        ' test. These VB Or and And operators evaluate both sides.
        If strCasingLengthSelection = "Yes" _
        Or strCasingPlacement = "Head, Sides, and Sill" _
        Or (SMG.WIDs.Count = 1 And (common.Windows(0).Shape = WindowTypes.Polygon _
                                    Or common.Windows(0).Shape = WindowTypes.Trapezoid_Left _
                                    Or common.Windows(0).Shape = WindowTypes.Triangle)) Then
            blnSidesandSill = True
        End If

        Dim blnBackband As Boolean = False
        ' This is set only when the back band answer is exactly Yes and the casing name contains
        ' the tested profile code. While it is set, profiles are fetched with the back band
        ' included, and no separate back band pieces are created anywhere below.
        If strCasingBackerProfile = "Yes" And strCasing.Contains("B822M") Then blnBackband = True


        Dim sngBackerWidth As Single = 0
        ' A back band answer that contains Yes, with the back band not built in, gives a 0.75
        ' backer width. Casing offsets are reduced by this width, while the separate back band
        ' pieces use the unreduced casing offsets.
        If (strCasingBackerProfile.Contains("Yes") And (blnBackband = False)) Then
            sngBackerWidth = 0.75
        End If

        Dim sngStuccoReturnwidth As Single = 0
        If strCasing = "Stucco Casing (B8329)" Then sngStuccoReturnwidth = 1 + (3 / 16)

        ' Special top casing gives side pieces a LapHeadThrough top end and head pieces a
        ' LapHeadThrough first end. No-head laps change the sill-end cut of sill, side and head
        ' casing pieces.
        Dim blnSpecialTopCasing As Boolean = False
        Dim blnNoHeadCasing As Boolean = False

        ' These flags are considered only outside the series tested here and only for flat casing
        ' that is not mitered. Special top casing starts True and is cleared by any window that
        ' has no top mulls and is not an arch. It survives only when every window has top mulls or
        ' is an arch.
        If Series <> "VistaLuxe Collection" And (strCasing.Contains("Flat Casing") And strCasing.Contains("Mitered") = False) Then
            blnSpecialTopCasing = True

            For Each WID As WeltaRia.AWindow In SMG.WIDs
                If WID.TopMulls Is Nothing Then
                    If WID.Shape <> WindowTypes.Arch Then blnSpecialTopCasing = False
                End If
            Next

            ' No-head laps apply only when the sill is cased or placement is the no-head
            ' sides-and-sill option. The flag starts True and is cleared by any window without
            ' bottom mulls whose shape is one of the five listed, or whose shape name contains w/o
            ' Legs.
            If Series <> "VistaLuxe Collection" AndAlso (blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill") Then
                blnNoHeadCasing = True
                For Each WID As WeltaRia.AWindow In SMG.WIDs
                    If WID.BottomMulls Is Nothing Then
                        Select Case WID.Shape
                            Case WeltaRia.WindowTypes.FixedTrapezoid_Bottom, _
                                WeltaRia.WindowTypes.Polygon, WeltaRia.WindowTypes.SquareOctagon, _
                                WeltaRia.WindowTypes.Trapezoid_Left, WeltaRia.WindowTypes.Triangle
                                blnNoHeadCasing = False
                            Case Else
                                If WID.Shape.ToString.Contains("w/o Legs") Then blnNoHeadCasing = False
                        End Select
                    End If
                Next
            End If

            ' For the series compared here, both flags are cleared when the back band is built in
            ' or when the casing is not the 3 1/2" flat casing.
            If Series = "Ultra Series" AndAlso (blnBackband Or strCasing.Contains("3 1/2"" Flat Casing") = False) Then
                blnSpecialTopCasing = False
                blnNoHeadCasing = False
            End If

        End If

        ' Any placement that contains No Head Casing forces special top casing, even when the
        ' flat-casing branch above was skipped. Side pieces then take a LapHeadThrough top end
        ' with a top offset of 0.
        If (strCasingPlacement.Contains("No Head Casing") And blnSpecialTopCasing = False) Then blnSpecialTopCasing = True


        ' This finds the lowest StartY in the group, starting from a value above any expected
        ' coordinate. BottomWIDs then holds every window whose StartY equals it exactly. For
        ' example, two side-by-side windows at StartY 0 under a transom at StartY 48 give two
        ' bottom windows.
        Dim sngBottomofWindow As Single = 999999
        For Each WID As WeltaRia.AWindow In SMG.WIDs
            If WID.StartY < sngBottomofWindow Then sngBottomofWindow = WID.StartY
        Next

        Dim BottomWIDs As New WeltaRia.WindowList
        For Each WID As WeltaRia.AWindow In SMG.WIDs
            If WID.StartY = sngBottomofWindow Then BottomWIDs.Add(WID)
        Next


        ' These are the sill-end offsets for the first and last bottom windows. They stay 0 when
        ' the sill is cased or placement is the no-head sides-and-sill option, because the side
        ' and head pieces then take their bottom offset from the casing offsets instead.
        Dim sngSillNosingWidth_LS As Single = 0
        Dim sngSillNosingWidth_RS As Single = 0
        Dim sngBackBandWidth_LS As Single = 0
        Dim sngBackBandWidth_RS As Single = 0

        Dim blnStepCasing As Boolean = False
        ' The loop visits only the first and last entries of BottomWIDs, in group order. Index 0
        ' fills the left values and Count - 1 fills the right values, so a single bottom window
        ' sets both sides from the same lookup.
        If blnSidesandSill = False And (strCasingPlacement <> "No Head Casing - Sides and Sill") Then
            For i = 0 To BottomWIDs.Count - 1
                If (i = 0 Or i = BottomWIDs.Count - 1) Then

                    Dim sngSillNosingWidth As Single = 0
                    Dim sngBackBandWidth As Single = 0

                    ' The groove type keys the sill nosing and back band width lookups. It stays
                    ' empty when no case matches, which includes both swinging door names and any
                    ' hung or sliding model without the tested words.
                    Dim strCasingGrooveType As String = ""
                    ' The product tree name, radius-head test, frame type and model are read from
                    ' this bottom window, not from the first window.
                    Dim strRadiusHead As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, BottomWIDs.Item(i))
                    Dim blnRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(BottomWIDs.Item(i))
                    Dim strFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(BottomWIDs.Item(i), "Unit", "Frame Type", True)
                    Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(BottomWIDs.Item(i), "Unit", "Model", True)

                    ' The named sill nosing forces a Flush groove in any series. Otherwise a
                    ' groove type is chosen only for the two series compared, by product tree
                    ' name. For example, a Sliding Door gives SP, and a Folding Door with a
                    ' recessed door sill gives Flush.
                    If strSillNosing = "3 1/2"" Sill Nosing (BU893/BU894)" Then
                        strCasingGrooveType = "Flush"
                    ElseIf Series = "Heritage Series" Or Series = "Ultra Series" Then
                        Select Case strRadiusHead
                            Case "Folding Door", "Folding Window"
                                strCasingGrooveType = "FD-WeepSill"
                                If strDoorSill.Contains("Recessed") Then strCasingGrooveType = "Flush"
                            Case "Sliding Door"
                                strCasingGrooveType = "SP"
                            Case "Sliding Door Transom"
                                ' A sliding door transom gets DH only in the first series
                                ' compared, and only with a radius head or a direct-set frame.
                                ' Every other case gets CS.
                                If Series = "Heritage Series" And (blnRadiusHead Or strFrameType = "Direct Set") Then
                                    strCasingGrooveType = "DH"
                                Else
                                    strCasingGrooveType = "CS"
                                End If
                            Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement"
                                strCasingGrooveType = "CS"
                            Case "Double Hung", "Single Hung", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window", _
                                "Double/Single Hung Studio", "Double/Single Hung Transom", "Double Hung Studio", "Single Hung Studio"
                                ' Hung and sliding windows get DH only when the model contains one
                                ' of the two words tested. Other models leave the groove type
                                ' empty.
                                If strModel.Contains("Traditional") Or strModel.Contains("Sterling") Then
                                    strCasingGrooveType = "DH"
                                End If
                            Case "Exterior Swinging Door", "Commercial Swinging Door"
                            Case "Swinging Door Transom"
                                ' The outswing-type model words and the two frame words are
                                ' checked first. So a model containing both Outswing and
                                ' Traditional gets CS, not DH.
                                If strModel.Contains("Outswing") Or strModel.Contains("Crank Out") Or strModel.Contains("Push Out") Or strFrameType.Contains("OGEE") Or strFrameType.Contains("Beveled") Then
                                    strCasingGrooveType = "CS"
                                ElseIf strModel.Contains("Inswing") Or strModel.Contains("Traditional") Then
                                    strCasingGrooveType = "DH"
                                End If
                        End Select
                    End If

                    ' The width is looked up under the "275" key by groove type, casing name and
                    ' series. A non-numeric result leaves the width at 0, and a numeric string is
                    ' converted to Single implicitly.
                    Dim strSillNosingWidth As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "275", strCasingGrooveType, strCasing, Series)
                    If IsNumeric(strSillNosingWidth) Then sngSillNosingWidth = strSillNosingWidth

                    ' The back band width uses the same lookup with a back band key in place of
                    ' the casing name. The narrow back band answer switches to the narrow key.
                    If strCasingBackerProfile.Contains("Yes") Then
                        Dim strBackBandGrooveType As String = "BackBand"
                        If strCasingBackerProfile = "Yes, Narrow (BU905)" Then strBackBandGrooveType = "BackBand-Narrow"
                        Dim strBackBandWidth As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "275", strCasingGrooveType, strBackBandGrooveType, Series)
                        If IsNumeric(strBackBandWidth) Then sngBackBandWidth = strBackBandWidth
                    End If

                    ' When the back band is built into the casing and its looked-up width is
                    ' positive, that width replaces the sill nosing width as the side's end
                    ' offset. The separate back band width is kept either way for the back band
                    ' pieces.
                    If i = 0 Then
                        sngSillNosingWidth_LS = sngSillNosingWidth
                        sngBackBandWidth_LS = sngBackBandWidth
                        If (blnBackband And sngBackBandWidth > 0) Then sngSillNosingWidth_LS = sngBackBandWidth_LS
                    End If

                    If i = BottomWIDs.Count - 1 Then
                        sngSillNosingWidth_RS = sngSillNosingWidth
                        sngBackBandWidth_RS = sngBackBandWidth
                        If (blnBackband And sngBackBandWidth > 0) Then sngSillNosingWidth_RS = sngBackBandWidth_RS
                    End If
                End If
            Next
        End If

        ' All piece widths start at 0. With a non-numeric flat width, the casing pieces get zero
        ' width unless the sill nosing lookup below sets sngSillWidth.
        Dim sngSillWidth As Single = 0
        Dim sngLeftsideWidth As Single = 0
        Dim sngHeadWidth As Single = 0
        Dim sngRightsideWidth As Single = 0

        ' The flat width is looked up under "274" by casing name. For special-width flat casing,
        ' the typed width is converted from a fraction instead, and the casing name is prefixed
        ' with it. Part names then read like "4 1/2 Special Width Flat Casing Sill", and the exact
        ' strCasing comparisons below no longer match this name.
        Dim strFlatWidth As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "274", strCasing, "Width", "-")
        If (strCasing = "Special Width Flat Casing" AndAlso strFlatCasingWidth <> "") Then
            strFlatWidth = CommonConstants.Frac2Num(strFlatCasingWidth)
            strCasing = strFlatCasingWidth & " " & strCasing
        End If
        ' The head and both sides share one width, and the backer width is added only while
        ' blnBackband is set. The sill width is taken from the flat width only when the sill is
        ' cased.
        If IsNumeric(strFlatWidth) Then
            sngLeftsideWidth = strFlatWidth
            sngHeadWidth = strFlatWidth
            sngRightsideWidth = strFlatWidth
            If blnBackband = True Then
                sngLeftsideWidth = sngLeftsideWidth + sngBackerWidth
                sngHeadWidth = sngHeadWidth + sngBackerWidth
                sngRightsideWidth = sngRightsideWidth + sngBackerWidth
            End If
            If blnSidesandSill = True Then
                sngSillWidth = strFlatWidth
                If blnBackband Then sngSillWidth = sngSillWidth + sngBackerWidth
            End If
        End If

        ' The sill nosing lookup key is "-" unless a bottom window in the first series compared
        ' has a model containing one of the three listed words. In that case the key is MDH.
        Dim strSillWidth As String = "-"
        If BottomWIDs.Count > 0 Then
            For Each BottomWID As WeltaRia.Window In BottomWIDs
                Dim strUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(BottomWID, "Unit", "Model", True)
                If Series = "Heritage Series" AndAlso (strUnitModel.Contains("Magnum") Or strUnitModel.Contains("Old World Classic") Or strUnitModel.Contains("Majesta")) Then strSillWidth = "MDH"
            Next
        End If

        ' The looked-up nosing width replaces sngSillWidth only when the sill is not cased. With a
        ' cased sill, both the sill casing and the sill nosing use the flat casing width.
        Dim strSillNosingWidthZALDETIALookup As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "274", strSillNosing, "Width", strSillWidth)
        If (IsNumeric(strSillNosingWidthZALDETIALookup) AndAlso blnSidesandSill = False) Then sngSillWidth = strSillNosingWidthZALDETIALookup

        If strCasingPlacement.Contains("No Head Casing") Then sngHeadWidth = 0

        ' Left, Right, Top and Bottom track the group's outer edges, with -99 meaning not yet set.
        ' An offset is kept only from the window that pushes that edge furthest. For example,
        ' windows at StartX 0 and 36 with left offsets 1 and 2 give edges -1 and 34, so the left
        ' offset 1 is kept.
        Dim CasingOffsetSettings As New OffsetSettings
        Dim NewOffsetSettings As New OffsetSettings
        Dim Left As Single = -99 : Dim Right As Single = -99 : Dim Top As Single = -99 : Dim Bottom As Single = -99
        For Each WID As WeltaRia.AWindow In SMG.WIDs
            ' The offsets come from a call made by class and function name, with an argument array
            ' holding the window set, the exterior casing tip-to-tip type and the window.
            NewOffsetSettings = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {WID.ParentWindowset, WeltaRia.TipToTipTypes.ExteriorCasing, WID})
            If WID.StartX - NewOffsetSettings.LeftSideOffset < Left Or Left = -99 Then
                Left = WID.StartX - NewOffsetSettings.LeftSideOffset
                CasingOffsetSettings.LeftSideOffset = NewOffsetSettings.LeftSideOffset
            End If
            If WID.EndX + NewOffsetSettings.RightSideOffset > Right Or Right = -99 Then
                Right = WID.EndX + NewOffsetSettings.RightSideOffset
                CasingOffsetSettings.RightSideOffset = NewOffsetSettings.RightSideOffset
            End If
            If WID.StartY - NewOffsetSettings.BottomOffset < Bottom Or Bottom = -99 Then
                Bottom = WID.StartY - NewOffsetSettings.BottomOffset
                CasingOffsetSettings.BottomOffset = NewOffsetSettings.BottomOffset
            End If
            If WID.EndY + NewOffsetSettings.TopOffset > Top Or Top = -99 Then
                Top = WID.EndY + NewOffsetSettings.TopOffset
                CasingOffsetSettings.TopOffset = NewOffsetSettings.TopOffset
            End If
        Next
        ' Only the stucco return casing adds 53/64 here. It goes on both sides, on the top unless
        ' the placement has no head casing, and on the bottom only when the sill is cased. Every
        ' other casing adds 0.
        Dim sngStuccoReturnOffset As Single = 0
        If strCasing = "Stucco Return (BU910)" Then sngStuccoReturnOffset = (53 / 64)
        If strCasingPlacement.Contains("No Head Casing") = False Then CasingOffsetSettings.TopOffset += sngStuccoReturnOffset
        CasingOffsetSettings.LeftSideOffset += sngStuccoReturnOffset
        CasingOffsetSettings.RightSideOffset += sngStuccoReturnOffset
        If blnSidesandSill = True Then CasingOffsetSettings.BottomOffset += sngStuccoReturnOffset

        ' sngLengthReduction collects the retaining clip count across casing pieces. WindowGeoBom
        ' collects every part created below and becomes the node added at the end.
        Dim sngLengthReduction As Single = 0
        Dim WindowGeoBom As New CommonLibrary.MultilevelBom("Exterior Casing/Accessories", 1.0)
        ' These are the outline segments of the whole group. If none are returned, the sub exits
        ' before any part is created, and no node is added.
        Dim compSegs As CompSegment() = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(SMG.WIDs, , , True)
        If compSegs Is Nothing Then Exit Sub

        ' Every piece is built against the rotated array. The neighbour indexes wrap around:
        ' segment 0's left neighbour is the last segment, and the last segment's right neighbour
        ' is segment 0.
        Dim compSegsRotated As CompSegment() = CSSharedFunctions.RotateCompSegments(compSegs)
        For i = 0 To compSegsRotated.Length - 1
            Dim compseg As CompSegment = compSegsRotated(i)
            ' Parts are chosen by the orientation's enum name. A segment with any orientation
            ' other than the four handled creates no parts.
            Dim orient As String = compseg.Orientation.ToString
            Dim leftIndex As Integer = i - 1
            If leftIndex < 0 Then leftIndex = compSegsRotated.Length - 1
            Dim rightIndex As Integer = i + 1
            If rightIndex > compSegsRotated.Length - 1 Then rightIndex = 0

            Select Case orient
                Case "Sill"

                    'Sill Nosing
                    If strSillNosing <> "" And strSillNosing <> "No Sill Nosing" Then
                        Dim sillNosingLength As Single = sngSillWidth
                        Dim sillNoingBottomOffset As Single = CasingOffsetSettings.BottomOffset - sillNosingLength
                        Dim sillNosingLeftOffset As Single = CasingOffsetSettings.LeftSideOffset
                        Dim sillNosingTopOffset As Single = CasingOffsetSettings.TopOffset
                        Dim sillNosingRightOffset As Single = CasingOffsetSettings.RightSideOffset
                        ' For the series compared here and the three listed nosings, the left, top
                        ' and right offsets are each reduced by 1/16.
                        If Series = "Ultra Series" And (strSillNosing = "1 5/8"" Sill Nosing (B8309)" Or strSillNosing = "2 1/8"" Sill Nosing (B8310)" Or strSillNosing = "Historic 2"" x 2"" Sill Nosing (B8321)") Then
                            sillNosingLeftOffset -= (1 / 16)
                            sillNosingTopOffset -= (1 / 16)
                            sillNosingRightOffset -= (1 / 16)
                        End If
                        ' For the 6-inch or Custom horn answer, 6 is added to the left, top and
                        ' right offsets. A numeric custom size replaces the 6, so a custom 3 1/2
                        ' adds 3.5. Text that is not numeric keeps 6.
                        If strExtendedHornSize = "6"" on Each Side" Or strExtendedHornSize = "Custom" Then
                            Dim sillNosingOverlap As Single = 6
                            If (strCustomExtendedHornSize <> "" AndAlso IsNumeric(CommonConstants.Frac2Num(strCustomExtendedHornSize))) Then sillNosingOverlap = CStr(CommonConstants.Frac2Num(strCustomExtendedHornSize))
                            sillNosingLeftOffset += sillNosingOverlap
                            sillNosingTopOffset += sillNosingOverlap
                            sillNosingRightOffset += sillNosingOverlap
                        End If
                        ' The nosing profile is fetched without the back band. It is passed with
                        ' Miter and LapSillThrough end cuts, together with the rotated array and
                        ' this segment.
                        Dim SillPart As String = WoodAddExteriorCasingParts_GetProfile(strSillNosing, "Sill", common, False, "")
                        WoodCreatePartsWithDimensions(strSillNosing, SillPart, sillNosingLength, sillNoingBottomOffset, sillNosingLeftOffset, sillNosingTopOffset, sillNosingRightOffset, "Miter", "LapSillThrough", "Sill Nosing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                    End If
                    'Exterior Casing
                    If blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill" Then
                        Dim sillLength As Single = sngSillWidth
                        Dim sillBottomOffset As Single = CasingOffsetSettings.BottomOffset - (sillLength + sngBackerWidth)
                        Dim sillleftOffset As Single = CasingOffsetSettings.LeftSideOffset - sngBackerWidth
                        Dim sillTopOffset As Single = CasingOffsetSettings.TopOffset - sngBackerWidth
                        Dim sillRightOffset As Single = CasingOffsetSettings.RightSideOffset - sngBackerWidth
                        Dim SillPart As String = WoodAddExteriorCasingParts_GetProfile(strCasing, "Sill", common, blnBackband, "")
                        ' With no-head laps, the ends are Miter then LapSillThrough, and the
                        ' series compared here trims a further 3/32 unless the back band answer is
                        ' exactly Yes. Groove filler casings in the other series shift three
                        ' offsets by their own width and lap through at both ends. Everything else
                        ' miters at both ends.
                        If blnNoHeadCasing = True Then
                            If Series = "Ultra Series" And strCasingBackerProfile <> "Yes" Then
                                sillleftOffset -= (3 / 32)
                                sillTopOffset -= (3 / 32)
                                sillRightOffset -= (3 / 32)
                            End If
                            WoodCreatePartsWithDimensions(strCasing & " Sill", SillPart, sillLength, sillBottomOffset, sillleftOffset, sillTopOffset, sillRightOffset, "Miter", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                        ElseIf ((strCasing = "Accessory Groove Filler (BU825)" Or strCasing = "Accessory Groove Filler (BU940/BU941)") And Series = "VistaLuxe Collection") Then
                            sillleftOffset -= sillLength
                            sillTopOffset -= sillLength
                            sillRightOffset -= sillLength
                            WoodCreatePartsWithDimensions(strCasing & " Sill", SillPart, sillLength, sillBottomOffset, sillleftOffset, sillTopOffset, sillRightOffset, "LapSideThrough", "LapSideThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                        Else
                            WoodCreatePartsWithDimensions(strCasing & " Sill", SillPart, sillLength, sillBottomOffset, sillleftOffset, sillTopOffset, sillRightOffset, "Miter", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                        End If
                        ' Clips are counted per casing piece for the two flat casings in this
                        ' series: 3 for a segment up to 36, 5 up to 72, and 6 beyond. For example,
                        ' a sill of 30, sides of 60 and a head of 80 give 3 + 5 + 5 + 6 = 19.
                        If Series = "VistaLuxe Collection" And (strCasing = "Flat Casing (BU911)" Or strCasing = "Flat Casing (BU916)") Then
                            If compseg.CompLength <= 36 Then
                                sngLengthReduction += 3
                            ElseIf compseg.CompLength <= 72 Then
                                sngLengthReduction += 5
                            Else
                                sngLengthReduction += 6
                            End If
                        End If
                    End If
                    'Back Band
                    If strCasingBackerProfile.Contains("Yes") And (blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill") And blnBackband = False Then
                        Dim BackBandLength As Single = 3 / 2
                        Dim BackBandBottomOffset As Single = CasingOffsetSettings.BottomOffset - BackBandLength
                        Dim BackBandLeftOffset As Single = CasingOffsetSettings.LeftSideOffset
                        Dim BackBandTopOffset As Single = CasingOffsetSettings.TopOffset
                        Dim BackBandRightOffset As Single = CasingOffsetSettings.RightSideOffset
                        Dim BackBandPart As String = WoodAddExteriorCasingParts_GetProfile("Back Band", "Sill", common, False, "")
                        WoodCreatePartsWithDimensions("Back Band Sill", BackBandPart, BackBandLength, BackBandBottomOffset, BackBandLeftOffset, BackBandTopOffset, BackBandRightOffset, "Miter", "Miter", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                    End If
                Case "LeftSide"
                    ' Side casing is skipped for an empty casing or No Casing. Its left offset is
                    ' reduced by the side width plus the backer width.
                    If strCasing <> "" And strCasing <> "No Casing" Then
                        Dim leftsideLength As Single = sngLeftsideWidth
                        Dim LeftsideBottomOffset As Single = 0
                        Dim leftsideLeftOffset As Single = CasingOffsetSettings.LeftSideOffset - (leftsideLength + sngBackerWidth)
                        Dim LeftsideTopOffset As Single = 0
                        ' The bottom offset comes from the casing offsets when the sill is cased,
                        ' or when neither end of the segment sits at the group's lowest Y. A side
                        ' that ends at the sill without sill casing takes the left sill-end offset
                        ' instead.
                        If blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill" Or (CommonConstants.SinglesAreEqual(compSegsRotated(i).StartPoint.Y, sngBottomofWindow) Or CommonConstants.SinglesAreEqual(compSegsRotated(i).EndPoint.Y, sngBottomofWindow)) = False Then
                            LeftsideBottomOffset = CasingOffsetSettings.BottomOffset - sngBackerWidth
                        Else
                            LeftsideBottomOffset = sngSillNosingWidth_LS
                        End If
                        Dim LeftsidePart As String = WoodAddExteriorCasingParts_GetProfile(strCasing, "LeftSide", common, blnBackband, "")
                        ' With special top casing, the top offset clears the head width plus the
                        ' backer, or is 0 for no-head placements, and the top end laps through the
                        ' head. At the sill, the end miters only for a cased sill without no-head
                        ' laps, and laps through otherwise. A side that does not reach the bottom
                        ' miters there.
                        If blnSpecialTopCasing = True Then
                            LeftsideTopOffset = CasingOffsetSettings.TopOffset - (sngHeadWidth + sngBackerWidth)
                            If strCasingPlacement.Contains("No Head Casing") Then LeftsideTopOffset = 0
                            If CommonConstants.SinglesAreEqual(compSegsRotated(i).StartPoint.Y, sngBottomofWindow) Or CommonConstants.SinglesAreEqual(compSegsRotated(i).EndPoint.Y, sngBottomofWindow) Then
                                If (blnSidesandSill And (blnNoHeadCasing = False)) Then
                                    WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, LeftsideTopOffset, 0, "LapHeadThrough", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                Else
                                    WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, LeftsideTopOffset, 0, "LapHeadThrough", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                End If
                            Else
                                WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, LeftsideTopOffset, 0, "LapHeadThrough", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        Else
                            ' Without special top casing, the top offset drops only the backer
                            ' width and the top end miters. Groove filler casings in the series
                            ' compared get a zero top offset and lap through at both ends.
                            LeftsideTopOffset = CasingOffsetSettings.TopOffset - sngBackerWidth

                            If (strCasing = "Accessory Groove Filler (BU825)" Or strCasing = "Accessory Groove Filler (BU940/BU941)") And Series = "VistaLuxe Collection" Then
                                WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, 0, 0, "LapSideThrough", "LapSideThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            ElseIf CommonConstants.SinglesAreEqual(compSegsRotated(i).StartPoint.Y, sngBottomofWindow) Or CommonConstants.SinglesAreEqual(compSegsRotated(i).EndPoint.Y, sngBottomofWindow) Then
                                If (blnSidesandSill And (blnNoHeadCasing = False)) Then
                                    WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, LeftsideTopOffset, 0, "Miter", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                Else
                                    WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, LeftsideTopOffset, 0, "Miter", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                End If
                            Else
                                WoodCreatePartsWithDimensions(strCasing & " LeftSide", LeftsidePart, leftsideLength, LeftsideBottomOffset, leftsideLeftOffset, LeftsideTopOffset, 0, "Miter", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        End If
                        ' The same clip count as for the sill is added for each side casing
                        ' segment, by that segment's length.
                        If Series = "VistaLuxe Collection" And (strCasing = "Flat Casing (BU911)" Or strCasing = "Flat Casing (BU916)") Then
                            If compseg.CompLength <= 36 Then
                                sngLengthReduction += 3
                            ElseIf compseg.CompLength <= 72 Then
                                sngLengthReduction += 5
                            Else
                                sngLengthReduction += 6
                            End If
                        End If
                    End If
                    'Back Band
                    If strCasingBackerProfile.Contains("Yes") And blnBackband = False Then
                        Dim leftsideBackbandLength As Single = 3 / 2
                        Dim leftsideBackbandLeftOffset As Single = CasingOffsetSettings.LeftSideOffset - leftsideBackbandLength
                        Dim leftsideBackbandTopOffset As Single = CasingOffsetSettings.TopOffset
                        Dim leftsideBackbandRightOffset As Single = 0
                        Dim leftsideBackbandPart As String = WoodAddExteriorCasingParts_GetProfile("Back Band", "LeftSide", common, False, "")
                        If blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill" Then
                            Dim leftsideBackbandBottomOffset As Single = CasingOffsetSettings.BottomOffset
                            If strCasingPlacement.Contains("No Head Casing") Then
                                ' For no-head placements the back band's head end laps through. It
                                ' miters at the sill only when the sill is cased.
                                WoodCreatePartsWithDimensions("Back Band LeftSide", leftsideBackbandPart, leftsideBackbandLength, leftsideBackbandBottomOffset, leftsideBackbandLeftOffset, leftsideBackbandTopOffset, leftsideBackbandRightOffset, "LapHeadThrough", "Miter", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            Else
                                WoodCreatePartsWithDimensions("Back Band LeftSide", leftsideBackbandPart, leftsideBackbandLength, leftsideBackbandBottomOffset, leftsideBackbandLeftOffset, leftsideBackbandTopOffset, leftsideBackbandRightOffset, "Miter", "Miter", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        Else
                            Dim leftsideBackbandBottomOffset As Single = sngBackBandWidth_LS
                            If strCasingPlacement.Contains("No Head Casing") Then
                                WoodCreatePartsWithDimensions("Back Band LeftSide", leftsideBackbandPart, leftsideBackbandLength, leftsideBackbandBottomOffset, leftsideBackbandLeftOffset, leftsideBackbandTopOffset, leftsideBackbandRightOffset, "LapHeadThrough", "LapSillThrough", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            Else
                                WoodCreatePartsWithDimensions("Back Band LeftSide", leftsideBackbandPart, leftsideBackbandLength, leftsideBackbandBottomOffset, leftsideBackbandLeftOffset, leftsideBackbandTopOffset, leftsideBackbandRightOffset, "Miter", "LapSillThrough", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        End If
                    End If

                Case "Head"
                    ' Head pieces, both casing and back band, are skipped for any no-head
                    ' placement and for the groove filler casings in the series compared.
                    If ((strCasingPlacement.Contains("No Head Casing") Or ((strCasing = "Accessory Groove Filler (BU825)" Or strCasing = "Accessory Groove Filler (BU940/BU941)") And Series = "VistaLuxe Collection")) = False) Then 'If Head casing piece
                        If strCasing <> "" And strCasing <> "No Casing" Then
                            Dim HeadLength As Single = sngHeadWidth
                            Dim HeadBottomOffset As Single = 0
                            ' The top offset is reduced by the head width plus the backer, while
                            ' left and right are reduced only by the backer.
                            Dim HeadleftOffset As Single = CasingOffsetSettings.LeftSideOffset - sngBackerWidth
                            Dim HeadTopOffset As Single = CasingOffsetSettings.TopOffset - (HeadLength + sngBackerWidth)
                            Dim HeadRightOffset As Single = CasingOffsetSettings.RightSideOffset - sngBackerWidth
                            Dim HeadPart As String = WoodAddExteriorCasingParts_GetProfile(strCasing, "Head", common, blnBackband, "")

                            ' When the sill is cased, the bottom offset comes from the casing
                            ' offsets. Otherwise it takes the sill-end offset of whichever
                            ' neighbouring segment is a sill, checking the left neighbour first,
                            ' and it stays 0 when neither neighbour is.
                            If blnSidesandSill = True Then
                                HeadBottomOffset = CasingOffsetSettings.BottomOffset - sngBackerWidth
                            ElseIf compSegsRotated(leftIndex).Orientation = Orientation.Sill Then
                                HeadBottomOffset = sngSillNosingWidth_LS
                            ElseIf compSegsRotated(rightIndex).Orientation = Orientation.Sill Then
                                HeadBottomOffset = sngSillNosingWidth_RS
                            End If

                            ' With special top casing the first end laps through, after a 3/32
                            ' trim for the series compared here unless the back band answer is
                            ' exactly Yes. In both branches, the second end miters only with no
                            ' sill nosing and no no-head laps. Any nosing answer other than empty
                            ' or No Sill Nosing makes it LapSillThrough.
                            If blnSpecialTopCasing = True Then
                                If Series = "Ultra Series" And strCasingBackerProfile <> "Yes" Then
                                    HeadBottomOffset -= (3 / 32)
                                    HeadleftOffset -= (3 / 32)
                                    HeadRightOffset -= (3 / 32)
                                End If
                                If ((strSillNosing <> "" And strSillNosing <> "No Sill Nosing") Or blnNoHeadCasing) = False Then
                                    WoodCreatePartsWithDimensions(strCasing & " Head", HeadPart, HeadLength, HeadBottomOffset, HeadleftOffset, HeadTopOffset, HeadRightOffset, "LapHeadThrough", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                Else
                                    WoodCreatePartsWithDimensions(strCasing & " Head", HeadPart, HeadLength, HeadBottomOffset, HeadleftOffset, HeadTopOffset, HeadRightOffset, "LapHeadThrough", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                End If
                            Else
                                If ((strSillNosing <> "" And strSillNosing <> "No Sill Nosing") Or blnNoHeadCasing) = False Then
                                    WoodCreatePartsWithDimensions(strCasing & " Head", HeadPart, HeadLength, HeadBottomOffset, HeadleftOffset, HeadTopOffset, HeadRightOffset, "Miter", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                Else
                                    WoodCreatePartsWithDimensions(strCasing & " Head", HeadPart, HeadLength, HeadBottomOffset, HeadleftOffset, HeadTopOffset, HeadRightOffset, "Miter", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                End If
                            End If
                            ' The same clip count is added for each head casing segment.
                            If Series = "VistaLuxe Collection" And (strCasing = "Flat Casing (BU911)" Or strCasing = "Flat Casing (BU916)") Then
                                If compseg.CompLength <= 36 Then
                                    sngLengthReduction += 3
                                ElseIf compseg.CompLength <= 72 Then
                                    sngLengthReduction += 5
                                Else
                                    sngLengthReduction += 6
                                End If
                            End If
                        End If

                        'Back Band
                        If strCasingBackerProfile.Contains("Yes") And blnBackband = False Then
                            Dim HeadBackbandLength As Single = 3 / 2
                            Dim HeadBackbandBottomOffset As Single = 0
                            Dim HeadBackbandLeftOffset As Single = CasingOffsetSettings.LeftSideOffset
                            Dim HeadBackbandTopOffset As Single = CasingOffsetSettings.TopOffset - HeadBackbandLength
                            Dim HeadBackbandRightOffset As Single = CasingOffsetSettings.RightSideOffset

                            If blnSidesandSill = True Then
                                HeadBackbandBottomOffset = CasingOffsetSettings.BottomOffset
                            ElseIf compSegsRotated(leftIndex).Orientation = Orientation.Sill Then
                                HeadBackbandBottomOffset = sngBackBandWidth_LS
                            ElseIf compSegsRotated(rightIndex).Orientation = Orientation.Sill Then
                                HeadBackbandBottomOffset = sngBackBandWidth_RS
                            End If
                            Dim HeadBackbandPart As String = WoodAddExteriorCasingParts_GetProfile("Back Band", "Head", common, False, "")
                            ' Both ends miter only when the sill is cased. Otherwise the second
                            ' end laps through the sill.
                            If blnSidesandSill = True Then
                                WoodCreatePartsWithDimensions("Back Band Head", HeadBackbandPart, HeadBackbandLength, HeadBackbandBottomOffset, HeadBackbandLeftOffset, HeadBackbandTopOffset, HeadBackbandRightOffset, "Miter", "Miter", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            Else
                                WoodCreatePartsWithDimensions("Back Band Head", HeadBackbandPart, HeadBackbandLength, HeadBackbandBottomOffset, HeadBackbandLeftOffset, HeadBackbandTopOffset, HeadBackbandRightOffset, "Miter", "LapSillThrough", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        End If
                    End If
                ' The right side mirrors the left. Its right offset is reduced by the width plus
                ' the backer, its left offset stays 0, and a side ending at an uncased sill takes
                ' the right sill-end offset.
                Case "RightSide"

                    If strCasing <> "" And strCasing <> "No Casing" Then
                        Dim rightsideLength As Single = sngRightsideWidth
                        Dim RightSideBottomOffset As Single = 0
                        Dim rightsideLeftOffset As Single = 0
                        Dim rightsideRightOffset As Single = CasingOffsetSettings.RightSideOffset - (rightsideLength + sngBackerWidth)
                        Dim rightsideTopOffset As Single = 0
                        If blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill" Or (CommonConstants.SinglesAreEqual(compSegsRotated(i).StartPoint.Y, sngBottomofWindow) Or CommonConstants.SinglesAreEqual(compSegsRotated(i).EndPoint.Y, sngBottomofWindow)) = False Then
                            RightSideBottomOffset = CasingOffsetSettings.BottomOffset - sngBackerWidth
                        Else
                            RightSideBottomOffset = sngSillNosingWidth_RS
                        End If
                        Dim rightsidePart As String = WoodAddExteriorCasingParts_GetProfile(strCasing, "RightSide", common, blnBackband, "")
                        If blnSpecialTopCasing = True Then
                            rightsideTopOffset = CasingOffsetSettings.TopOffset - (sngHeadWidth + sngBackerWidth)
                            If strCasingPlacement.Contains("No Head Casing") Then rightsideTopOffset = 0
                            If CommonConstants.SinglesAreEqual(compSegsRotated(i).StartPoint.Y, sngBottomofWindow) Or CommonConstants.SinglesAreEqual(compSegsRotated(i).EndPoint.Y, sngBottomofWindow) Then
                                If (blnSidesandSill And (blnNoHeadCasing = False)) Then
                                    WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, rightsideTopOffset, rightsideRightOffset, "LapHeadThrough", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                Else
                                    WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, rightsideTopOffset, rightsideRightOffset, "LapHeadThrough", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                End If
                            Else
                                WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, rightsideTopOffset, rightsideRightOffset, "LapHeadThrough", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        Else
                            rightsideTopOffset = CasingOffsetSettings.TopOffset - sngBackerWidth

                            If (strCasing = "Accessory Groove Filler (BU825)" Or strCasing = "Accessory Groove Filler (BU940/BU941)") And Series = "VistaLuxe Collection" Then
                                WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, 0, rightsideRightOffset, "LapSideThrough", "LapSideThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)

                            ElseIf CommonConstants.SinglesAreEqual(compSegsRotated(i).StartPoint.Y, sngBottomofWindow) Or CommonConstants.SinglesAreEqual(compSegsRotated(i).EndPoint.Y, sngBottomofWindow) Then
                                If (blnSidesandSill And (blnNoHeadCasing = False)) Then
                                    WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, rightsideTopOffset, rightsideRightOffset, "Miter", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                Else
                                    WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, rightsideTopOffset, rightsideRightOffset, "Miter", "LapSillThrough", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                                End If
                            Else
                                WoodCreatePartsWithDimensions(strCasing & " RightSide", rightsidePart, rightsideLength, RightSideBottomOffset, rightsideLeftOffset, rightsideTopOffset, rightsideRightOffset, "Miter", "Miter", "Exterior Casing", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        End If
                        ' The same clip count is added for each right side casing segment.
                        If Series = "VistaLuxe Collection" And (strCasing = "Flat Casing (BU911)" Or strCasing = "Flat Casing (BU916)") Then
                            If compseg.CompLength <= 36 Then
                                sngLengthReduction += 3
                            ElseIf compseg.CompLength <= 72 Then
                                sngLengthReduction += 5
                            Else
                                sngLengthReduction += 6
                            End If
                        End If
                    End If
                    'Back Band
                    If strCasingBackerProfile.Contains("Yes") And blnBackband = False Then
                        Dim rightsideBackbandLength As Single = 3 / 2
                        Dim rightsideBackbandLeftOffset As Single = 0
                        Dim rightsideBackbandTopOffset As Single = CasingOffsetSettings.TopOffset
                        Dim rightsideBackbandRightOffset As Single = CasingOffsetSettings.RightSideOffset - rightsideBackbandLength
                        Dim rightsideBackbandPart As String = WoodAddExteriorCasingParts_GetProfile("Back Band", "RightSide", common, False, "")
                        If blnSidesandSill = True Or strCasingPlacement = "No Head Casing - Sides and Sill" Then
                            Dim rightsideBackbandBottomOffset As Single = CasingOffsetSettings.BottomOffset
                            If strCasingPlacement.Contains("No Head Casing") Then
                                WoodCreatePartsWithDimensions("Back Band RightSide", rightsideBackbandPart, rightsideBackbandLength, rightsideBackbandBottomOffset, rightsideBackbandLeftOffset, rightsideBackbandTopOffset, rightsideBackbandRightOffset, "LapHeadThrough", "Miter", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            Else
                                WoodCreatePartsWithDimensions("Back Band RightSide", rightsideBackbandPart, rightsideBackbandLength, rightsideBackbandBottomOffset, rightsideBackbandLeftOffset, rightsideBackbandTopOffset, rightsideBackbandRightOffset, "Miter", "Miter", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        Else
                            Dim rightsideBackbandBottomOffset As Single = sngBackBandWidth_RS
                            If strCasingPlacement.Contains("No Head Casing") Then
                                WoodCreatePartsWithDimensions("Back Band RightSide", rightsideBackbandPart, rightsideBackbandLength, rightsideBackbandBottomOffset, rightsideBackbandLeftOffset, rightsideBackbandTopOffset, rightsideBackbandRightOffset, "LapHeadThrough", "LapSillThrough", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            Else
                                WoodCreatePartsWithDimensions("Back Band RightSide", rightsideBackbandPart, rightsideBackbandLength, rightsideBackbandBottomOffset, rightsideBackbandLeftOffset, rightsideBackbandTopOffset, rightsideBackbandRightOffset, "Miter", "LapSillThrough", "Back Band", common.Windows(0), WindowGeoBom, compSegsRotated, compseg)
                            End If
                        End If
                    End If
            End Select
        Next

        ' One retaining clip part is added, with the collected count passed both as its quantity
        ' and as a Quantity instruction. The count only grows under the same series and casing
        ' test, and strCasing is not changed after the loop, so a positive count always reaches
        ' this call.
        If sngLengthReduction > 0 Then
            If Series = "VistaLuxe Collection" And (strCasing = "Flat Casing (BU911)" Or strCasing = "Flat Casing (BU916)") Then
                MBOMI.Add(New CommonLibrary.MultilevelBomInstruction("Quantity", CStr(sngLengthReduction)))
                CreatePartByLookup(WindowGeoBom, "Hardware", "BHDUL", "5153400", "Casing Retaining Clip", sngLengthReduction, "", "Casing Retaining Clip", "", MBOMI, Nothing)
            End If
        End If

        ' When the apply answer is No or Component Back-Order, every part collected so far gets a
        ' Ship Loose instruction, including the clip part added just before.
        If strCasingBackerRequired = "No" Or strCasingBackerRequired = "Component Back-Order" Then
            For Each Part As CommonLibrary.MultilevelBomPart In WindowGeoBom.Parts
                AddBomPartInstruction(Part, WindowGeoBom, "Ship Loose", "Yes")
            Next
        End If

        ' Instruction values are filled while the length-calculation instructions are still on the
        ' parts. Those instructions are removed from every part only afterwards.
        WoodPopulateGeoBomInstructionValues_ExteriorCasing(common, WindowGeoBom)


        For Each MBOMPart As CommonLibrary.MultilevelBomPart In WindowGeoBom.Parts
            RemoveLengthCalculationPartInstructions(MBOMPart.Instructions)
        Next

        ' The node is attached to the shared BOM only here, so either early exit leaves
        ' common.MultiLevelBOM unchanged.
        common.MultiLevelBOM.Add(WindowGeoBom)

    End Sub

End Class

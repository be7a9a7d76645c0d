' Partial BillOfMaterials methods that attach fabrication instructions to multilevel BOM parts and
' assemblies from a window's mull layout and its wrapping answers, and that gather cut-length
' parts for a Trackpoint lookup. The two instruction builders share one technique: each side's
' mulls are clipped to the window's extent and their overlaps summed, and that coverage is
' compared with the side's length to tell full coverage from partial. The 1137M builder turns
' coverage on the part's side into a jamb leg removal choice and also sets a once-per-assembly
' nose removal flag. The 1155M builder turns full coverage on each side into a dash-joined side
' code for label moves. The last method walks every window's BOM tree and the Common-level BOM,
' collects non-wood parts that carry a Cut Length, and hands them to
' LookupTrackpointValue_TeutonicLinealExtrusions.
Imports WeltaRia

Partial Public Class BillOfMaterials

    Inherits GeneratedScript_BillOfMaterials

    '******  TW10.001 1137M - VistaLuxe Fabbing Parts List Instruction
    Private Sub zAdd_1137M_VistaLuxeFabbingPartsListInstruction(ByVal oWindow As WeltaRia.AWindow, _
                                                                ByVal oAssembly As TormeVex.MultilevelBom, _
                                                                ByVal oPart As TormeVex.MultilevelBomPart)
        ' These four strings are the only values the 1137M instruction can carry;
        ' strFrameLegLength starts as No Leg Removal and keeps it unless a branch below picks
        ' another.
        Const strNoLegRemoval As String = "No Leg Removal"
        Const strRemoveJambLeg2 As String = "Remove Jamb Leg 2"  'larger of the 2 jamb legs -- the outside leg.  If they are the same size we default to the outside one
        Const strRemoveJambLeg1 As String = "Remove Jamb Leg 1"  'smaller of the 2 jamb legs -- the inside leg
        Const strRemoveJambLegCustom As String = "Remove Jamb Leg CUSTOM" 'custom jamb leg size -- need to enter custom size on the fab work order
        ' The sub-mull group is only needed to build the mull casing dictionary below, which
        ' decides which mulls count toward coverage.
        Dim oSubMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        ' The part's Part Orientation instruction picks the Select Case branch; any value other
        ' than Head, Sill, LeftSide or RightSide leaves No Leg Removal.
        Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
        ' The Interior Frame Prep answer is read from the parent wrapping and is used only in the
        ' fallback branches taken when the chosen side has no mulls.
        Dim strReturnFrameLegsLevel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Interior Frame Prep", True, "")
        Dim strJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, WeltaRia.VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
        Dim sngJambDepth As Single
        Dim JambDepthCheck As Boolean
        JambDepthCheck = False
        ' Frac2Num turns the fractional Jamb Depth text into a number so it can be range-checked
        ' against the nail fin casing window below.
        sngJambDepth = CommonConstants.Frac2Num(strJambDepth)
        'In this jmab depth, the nail fin casing is present on the top of window and hence the jamb legs are required to be left on the window.
        If sngJambDepth > 1.125 * 2.5 And sngJambDepth <= 1.325 * 2.5 Then
            ' The range is 2.8125 (exclusive) to 3.3125 (inclusive), so a depth of 3 sets the
            ' flag, while a depth of exactly 2.8125 or 3.5 does not.
            JambDepthCheck = True
        End If
        ' Mulls that are not keys in this dictionary never count toward coverage, whatever their
        ' type or casing answer.
        Dim oMulls As Dictionary(Of WeltaRia.Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(oSubMullGroup)
        Dim strFrameLegLength As String = strNoLegRemoval
        Select Case strPartOrientation
            ' For the head, only mulls on the window's top edge matter, and they are measured
            ' along X.
            Case "Head"
                ' When mulls exist but none qualify or overlap, the total stays 0 and the result
                ' stays No Leg Removal; the no-mull fallbacks below are not tried in that case.
                If oWindow.TopMulls.Count > 0 Then 'Mull List
                    Dim sngStart As Single, sngEnd As Single
                    Dim sngTotalMullsLength As Single = 0 'we need the collective length to see which jamb leg to remove
                    For Each oMull As WeltaRia.Mull In oWindow.TopMulls
                        Dim blnIncludeMullInLength As Boolean = False
                        ' A mull counts only if it has a real type, appears in the casing
                        ' dictionary, its casing info text starts with Basic, and its visible
                        ' Interior Mull Casing answer is one of the two 5/16 inch display names.
                        If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                            If oMulls.ContainsKey(oMull) Then
                                Dim EquivMullSize As CommonConstants.MilenixInteriorMullCasingInfo = oMulls(oMull) 'Equivalent Mull Size in Milenix Interior
                                Dim MullCasingSize As String = ""
                                Dim MullCasingSizeQ As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If MullCasingSizeQ IsNot Nothing Then
                                    ' A hidden question or hidden answer leaves MullCasingSize
                                    ' empty, which excludes the mull.
                                    If MullCasingSizeQ.Visible AndAlso MullCasingSizeQ.CurrentAnswer IsNot Nothing AndAlso MullCasingSizeQ.CurrentAnswer.Visible Then
                                        MullCasingSize = MullCasingSizeQ.CurrentAnswer.DisplayName
                                    End If
                                End If
                                If EquivMullSize.ToString.StartsWith("Basic") AndAlso (MullCasingSize = "5/16""" Or MullCasingSize = "Standard (5/16"")") Then
                                    blnIncludeMullInLength = True
                                End If
                            End If
                        End If
                        If blnIncludeMullInLength Then
                            Dim dMullTotalSize As Single
                            ' Each mull is clipped to the window's X span: with the window at 10
                            ' to 50 and a mull at 0 to 30, the counted part is 10 to 30, which is
                            ' 20.
                            sngStart = oWindow.StartX 'use this if there is no mull in this subgroup or start is greater than mull start
                            If oMull.StartX > oWindow.StartX Then sngStart = oMull.StartX
                            sngEnd = oWindow.EndX 'use this if there is no mull in this subgroup or end is less than mull end
                            If oMull.EndX < oWindow.EndX Then sngEnd = oMull.EndX
                            dMullTotalSize = sngEnd - sngStart
                            ' A mull that lies wholly outside the window clips to zero or a
                            ' negative length and is skipped, so it cannot reduce the total.
                            If dMullTotalSize > 0 Then
                                sngTotalMullsLength += dMullTotalSize
                            End If
                        End If
                    Next oMull
                    If sngTotalMullsLength > 0 Then
                        ' Coverage equal to or over the width means a full-length mull, so Leg 2
                        ' is removed; any shorter positive total needs a custom size. With a width
                        ' of 40, mulls clipped to 20 and 20 give 40 and pick Leg 2, while a single
                        ' 20 picks CUSTOM.
                        If CommonConstants.SinglesAreEqual(sngTotalMullsLength, oWindow.Width) Or sngTotalMullsLength > oWindow.Width Then
                            strFrameLegLength = strRemoveJambLeg2
                        Else
                            strFrameLegLength = strRemoveJambLegCustom
                        End If
                    End If
                ElseIf oWindow.TopMulls.Count = 0 And strReturnFrameLegsLevel = "Frame Legs Removed (Standard)" Then
                    ' The fallbacks are tried in order, so Frame Legs Removed (Standard) wins
                    ' first and an in-range jamb depth then forces Leg 2 even when the drywall
                    ' option is chosen.
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.TopMulls.Count = 0 And JambDepthCheck Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.TopMulls.Count = 0 And strReturnFrameLegsLevel = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then
                    ' Only the Leave 1 Frame Leg drywall option with an out-of-range jamb depth
                    ' removes the smaller inside leg; any other answer keeps No Leg Removal.
                    strFrameLegLength = strRemoveJambLeg1
                End If
            ' The sill branch repeats the head logic on the bottom-edge mulls, measured along X
            ' against the window width.
            Case "Sill"
                If oWindow.BottomMulls.Count > 0 Then 'Mull List
                    Dim sngStart As Single, sngEnd As Single
                    Dim sngTotalMullsLength As Single = 0 'we need the collective length to see which jamb leg to remove
                    For Each oMull As WeltaRia.Mull In oWindow.BottomMulls
                        Dim blnIncludeMullInLength As Boolean = False
                        If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                            If oMulls.ContainsKey(oMull) Then
                                Dim EquivMullSize As CommonConstants.MilenixInteriorMullCasingInfo = oMulls(oMull) 'Equivalent Mull Size in Milenix Interior
                                Dim MullCasingSize As String = ""
                                Dim MullCasingSizeQ As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If MullCasingSizeQ IsNot Nothing Then
                                    If MullCasingSizeQ.Visible AndAlso MullCasingSizeQ.CurrentAnswer IsNot Nothing AndAlso MullCasingSizeQ.CurrentAnswer.Visible Then
                                        MullCasingSize = MullCasingSizeQ.CurrentAnswer.DisplayName
                                    End If
                                End If
                                If EquivMullSize.ToString.StartsWith("Basic") AndAlso (MullCasingSize = "5/16""" Or MullCasingSize = "Standard (5/16"")") Then
                                    blnIncludeMullInLength = True
                                End If
                            End If
                        End If
                        If blnIncludeMullInLength Then
                            Dim dMullTotalSize As Single
                            sngStart = oWindow.StartX 'use this if there is no mull in this subgroup or start is greater than mull start
                            If oMull.StartX > oWindow.StartX Then sngStart = oMull.StartX
                            sngEnd = oWindow.EndX 'use this if there is no mull in this subgroup or end is less than mull end
                            If oMull.EndX < oWindow.EndX Then sngEnd = oMull.EndX
                            dMullTotalSize = sngEnd - sngStart
                            If dMullTotalSize > 0 Then
                                sngTotalMullsLength += dMullTotalSize
                            End If
                        End If
                    Next oMull
                    If sngTotalMullsLength > 0 Then
                        If CommonConstants.SinglesAreEqual(sngTotalMullsLength, oWindow.Width) Or sngTotalMullsLength > oWindow.Width Then
                            strFrameLegLength = strRemoveJambLeg2
                        Else
                            strFrameLegLength = strRemoveJambLegCustom
                        End If
                    End If
                ElseIf oWindow.BottomMulls.Count = 0 And strReturnFrameLegsLevel = "Frame Legs Removed (Standard)" Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.BottomMulls.Count = 0 And JambDepthCheck Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.BottomMulls.Count = 0 And strReturnFrameLegsLevel = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then
                    strFrameLegLength = strRemoveJambLeg1
                End If
            ' Side branches measure along Y between the window's StartY and EndY, but may shorten
            ' the span first for a window facing that side.
            Case "LeftSide"
                If oWindow.LeftMulls.Count > 0 Then 'Mull List
                    Dim sngStart As Single, sngEnd As Single
                    Dim dTotalLength As Single = 0
                    Dim dStartingPt As Single = oWindow.StartY
                    Dim dEndingPt As Single = oWindow.EndY
                    ' For a window facing left, the left side is the short side, so the end point
                    ' moves down by Height minus Frame Short Side: with StartY 0, EndY 60, Height
                    ' 60 and a short side of 40, the span becomes 0 to 40.
                    If oWindow.Facing = ParadigmPlus.FacingTypes.Left Then
                        Dim FrameShortSide As ParadigmPlus.Dimension = oWindow.Dimensions("Frame Short Side")

                        ' Without a Frame Short Side dimension, the full StartY to EndY span is
                        ' used.
                        If FrameShortSide IsNot Nothing Then
                            dEndingPt -= oWindow.Height - FrameShortSide.Value
                        End If
                    End If
                    For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
                        Dim blnIncludeMullInLength As Boolean = False
                        If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                            If oMulls.ContainsKey(oMull) Then
                                Dim EquivMullSize As CommonConstants.MilenixInteriorMullCasingInfo = oMulls(oMull) 'Equivalent Mull Size in Milenix Interior
                                Dim MullCasingSize As String = ""
                                Dim MullCasingSizeQ As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If MullCasingSizeQ IsNot Nothing Then
                                    If MullCasingSizeQ.Visible AndAlso MullCasingSizeQ.CurrentAnswer IsNot Nothing AndAlso MullCasingSizeQ.CurrentAnswer.Visible Then
                                        MullCasingSize = MullCasingSizeQ.CurrentAnswer.DisplayName
                                    End If
                                End If
                                If EquivMullSize.ToString.StartsWith("Basic") AndAlso (MullCasingSize = "5/16""" Or MullCasingSize = "Standard (5/16"")") Then
                                    blnIncludeMullInLength = True
                                End If
                            End If
                        End If
                        If blnIncludeMullInLength Then
                            Dim dMullTotalSize As Single
                            ' Mulls are clipped to the possibly shortened span, so mull length
                            ' above the short side never counts.
                            sngStart = dStartingPt 'use this if there is no mull in this subgroup or start is greater than mull start
                            If oMull.StartY > dStartingPt Then sngStart = oMull.StartY
                            sngEnd = dEndingPt 'use this if there is no mull in this subgroup or end is less than mull end
                            If oMull.EndY < dEndingPt Then sngEnd = oMull.EndY
                            dMullTotalSize = sngEnd - sngStart
                            If dMullTotalSize > 0 Then
                                dTotalLength += dMullTotalSize
                            End If
                        End If
                    Next oMull
                    If dTotalLength > 0 Then
                        ' Coverage is compared with the adjusted span, not Height, so in the
                        ' example above 40 of mull gives Leg 2 while 30 gives CUSTOM.
                        If CommonConstants.SinglesAreEqual(dTotalLength, dEndingPt - dStartingPt) Or dTotalLength > dEndingPt - dStartingPt Then
                            strFrameLegLength = strRemoveJambLeg2
                        Else
                            strFrameLegLength = strRemoveJambLegCustom
                        End If
                    End If
                ElseIf oWindow.LeftMulls.Count = 0 And strReturnFrameLegsLevel = "Frame Legs Removed (Standard)" Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.LeftMulls.Count = 0 And JambDepthCheck Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.LeftMulls.Count = 0 And strReturnFrameLegsLevel = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then
                    strFrameLegLength = strRemoveJambLeg1
                End If
            ' The right side mirrors the left, shortening the span only when the window faces
            ' right.
            Case "RightSide"
                If oWindow.RightMulls.Count > 0 Then 'Mull List
                    Dim sngStart As Single, sngEnd As Single
                    Dim dTotalLength As Single = 0
                    Dim dStartingPt As Single = oWindow.StartY
                    Dim dEndingPt As Single = oWindow.EndY
                    If oWindow.Facing = ParadigmPlus.FacingTypes.Right Then
                        Dim FrameShortSide As ParadigmPlus.Dimension = oWindow.Dimensions("Frame Short Side")

                        If FrameShortSide IsNot Nothing Then
                            dEndingPt -= oWindow.Height - FrameShortSide.Value
                        End If
                    End If
                    For Each oMull As WeltaRia.Mull In oWindow.RightMulls
                        Dim blnIncludeMullInLength As Boolean = False
                        If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                            If oMulls.ContainsKey(oMull) Then
                                Dim EquivMullSize As CommonConstants.MilenixInteriorMullCasingInfo = oMulls(oMull) 'Equivalent Mull Size in Milenix Interior
                                Dim MullCasingSize As String = ""
                                Dim MullCasingSizeQ As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                                If MullCasingSizeQ IsNot Nothing Then
                                    If MullCasingSizeQ.Visible AndAlso MullCasingSizeQ.CurrentAnswer IsNot Nothing AndAlso MullCasingSizeQ.CurrentAnswer.Visible Then
                                        MullCasingSize = MullCasingSizeQ.CurrentAnswer.DisplayName
                                    End If
                                End If
                                If EquivMullSize.ToString.StartsWith("Basic") AndAlso (MullCasingSize = "5/16""" Or MullCasingSize = "Standard (5/16"")") Then
                                    blnIncludeMullInLength = True
                                End If
                            End If
                        End If
                        If blnIncludeMullInLength Then
                            Dim dMullTotalSize As Single
                            sngStart = dStartingPt 'use this if there is no mull in this subgroup or start is greater than mull start
                            If oMull.StartY > dStartingPt Then sngStart = oMull.StartY
                            sngEnd = dEndingPt 'use this if there is no mull in this subgroup or end is less than mull end
                            If oMull.EndY < dEndingPt Then sngEnd = oMull.EndY
                            dMullTotalSize = sngEnd - sngStart
                            If dMullTotalSize > 0 Then
                                dTotalLength += dMullTotalSize
                            End If
                        End If
                    Next oMull
                    If dTotalLength > 0 Then
                        If CommonConstants.SinglesAreEqual(dTotalLength, dEndingPt - dStartingPt) Or dTotalLength > dEndingPt - dStartingPt Then
                            strFrameLegLength = strRemoveJambLeg2
                        Else
                            strFrameLegLength = strRemoveJambLegCustom
                        End If
                    End If
                ElseIf oWindow.RightMulls.Count = 0 And strReturnFrameLegsLevel = "Frame Legs Removed (Standard)" Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.RightMulls.Count = 0 And JambDepthCheck Then
                    strFrameLegLength = strRemoveJambLeg2
                ElseIf oWindow.RightMulls.Count = 0 And strReturnFrameLegsLevel = "Leave 1 Frame Leg to Capture 1/2"" Drywall" Then
                    strFrameLegLength = strRemoveJambLeg1
                End If
        End Select
        ' The leg instruction is added to the part on every call, including when the value is No
        ' Leg Removal.
        Dim oNewInstruction As New TormeVex.MultilevelBomInstruction("1137M - VistaLuxe Fabbing Parts List", strFrameLegLength)
        oPart.Instructions.Add(oNewInstruction)

        ' Nose removal defaults to No and is a per-assembly setting, unlike the per-part leg
        ' instruction.
        Dim strRemoveNose As String = "No"
        Dim strFrameStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
        ' Yes is chosen for a direct-set VistaLuxe with the Accent Match Casement/Awning frame
        ' style, or a casement/awning direct-set with the Accent style; the value is only written
        ' when the assembly has no Nose Removal instruction yet, so the first call for an assembly
        ' decides it.
        If (CSSharedFunctions.CC_IsVistaLuxeDirectSet(oWindow) And strFrameStyle = "Accent Match Casement/Awning") Or (CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(oWindow) And strFrameStyle = "Accent") Then
            strRemoveNose = "Yes"
        End If
        'Make sure there is no nose removal instruction (Door Standard)
        If oAssembly.Instructions.Item("Nose Removal") Is Nothing Then
            'Add the instruction
            AddNewAssembyInstruction(oAssembly, "Nose Removal", strRemoveNose)
        End If
    End Sub

    '******  TW10.001 1155M - VistaLuxe Move Label Instruction
    Private Sub zAdd_1155M_VistaLuxeMoveLabelInstruction(ByVal oWindow As WeltaRia.AWindow, _
                                            ByVal oAssembly As TormeVex.MultilevelBom, _
                                            ByVal strWelderCodeName As String)
        ' The Move Labels instruction is added before any checks, so every call records the welder
        ' code even when no side code follows.
        Dim oNewInstruction As New TormeVex.MultilevelBomInstruction("1155M - VistaLuxe Move Labels", strWelderCodeName)
        oAssembly.Instructions.Add(oNewInstruction)
        Dim strRemoveNailingFin As String
        Dim strPartLoc As String = ""
        ' The Nailing Fin answer comes from the parent wrapping; only the exact text No takes the
        ' all-sides path.
        strRemoveNailingFin = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Nailing Fin", True, "")
        If strRemoveNailingFin = "No" Then
            ' With no nailing fin, all four sides are listed in the fixed L, R, T, B order without
            ' checking mulls.
            strPartLoc = "L-R-T-B"
        Else
            ' Otherwise a side is listed only when its mulls fully cover it; the sides are checked
            ' in the order left, right, top, bottom so the code keeps that order.
            If oWindow.LeftMulls.Count > 0 Then 'Mull List
                Dim sngStart As Single, sngEnd As Single, sngTotalMullLength As Single = 0
                Dim blnIncludeMullInLength As Boolean
                Dim dStartingPt As Single = oWindow.StartY
                Dim dEndingPt As Single = oWindow.EndY
                ' As in the 1137M builder, a window facing left has its left span cut to the Frame
                ' Short Side before coverage is measured.
                If oWindow.Facing = ParadigmPlus.FacingTypes.Left Then
                    Dim FrameShortSide As ParadigmPlus.Dimension = oWindow.Dimensions("Frame Short Side")

                    If FrameShortSide IsNot Nothing Then
                        dEndingPt -= oWindow.Height - FrameShortSide.Value
                    End If
                End If
                For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
                    blnIncludeMullInLength = False
                    If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                        ' Here any mull with a real type counts; there is no casing-size filter as
                        ' in the leg removal logic.
                        blnIncludeMullInLength = True
                    End If
                    If blnIncludeMullInLength Then
                        Dim dMullTotalHeight As Single
                        sngStart = dStartingPt 'use this if there is no mull in this subgroup or start is greater than mull start
                        If oMull.StartY > dStartingPt Then sngStart = oMull.StartY
                        sngEnd = dEndingPt 'use this if there is no mull in this subgroup or end is less than mull end
                        If oMull.EndY < dEndingPt Then sngEnd = oMull.EndY
                        dMullTotalHeight = sngEnd - sngStart
                        If dMullTotalHeight > 0 Then
                            sngTotalMullLength += dMullTotalHeight
                        End If
                    End If
                Next oMull
                If sngTotalMullLength > 0 Then
                    ' Left is checked first, so it is appended to the empty string without a
                    ' leading dash.
                    If CommonConstants.SinglesAreEqual(sngTotalMullLength, dEndingPt - dStartingPt) Or sngTotalMullLength > dEndingPt - dStartingPt Then
                        strPartLoc = strPartLoc & "L"
                    End If
                End If
            End If
            ' The right side uses the same clipped Y coverage, shortened only for a window facing
            ' right.
            If oWindow.RightMulls.Count > 0 Then 'Mull List
                Dim sngStart As Single, sngEnd As Single, sngTotalMullLength As Single = 0
                Dim blnIncludeMullInLength As Boolean
                Dim dStartingPt As Single = oWindow.StartY
                Dim dEndingPt As Single = oWindow.EndY
                If oWindow.Facing = ParadigmPlus.FacingTypes.Right Then
                    Dim FrameShortSide As ParadigmPlus.Dimension = oWindow.Dimensions("Frame Short Side")

                    If FrameShortSide IsNot Nothing Then
                        dEndingPt -= oWindow.Height - FrameShortSide.Value
                    End If
                End If
                For Each oMull As WeltaRia.Mull In oWindow.RightMulls
                    blnIncludeMullInLength = False
                    If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                        blnIncludeMullInLength = True
                    End If
                    If blnIncludeMullInLength Then
                        Dim dMullTotalSize As Single
                        sngStart = dStartingPt 'use this if there is no mull in this subgroup or start is greater than mull start
                        If oMull.StartY > dStartingPt Then sngStart = oMull.StartY
                        sngEnd = dEndingPt 'use this if there is no mull in this subgroup or end is less than mull end
                        If oMull.EndY < dEndingPt Then sngEnd = oMull.EndY
                        dMullTotalSize = sngEnd - sngStart
                        If dMullTotalSize > 0 Then
                            sngTotalMullLength += dMullTotalSize
                        End If
                    End If
                Next oMull
                If sngTotalMullLength > 0 Then
                    If CommonConstants.SinglesAreEqual(sngTotalMullLength, dEndingPt - dStartingPt) Or sngTotalMullLength > dEndingPt - dStartingPt Then
                        ' Later letters get a leading dash only if something is already listed:
                        ' left and top covered give L-T, and top alone gives T.
                        If strPartLoc.Length > 0 Then
                            strPartLoc = strPartLoc & "-R"
                        Else
                            strPartLoc = "R"
                        End If
                    End If
                End If
            End If
            ' The top and bottom checks measure clipped X coverage against the window width, with
            ' no short-side adjustment.
            If oWindow.TopMulls.Count > 0 Then 'Mull List
                Dim sngStart As Single, sngEnd As Single, sngTotalMullLength As Single = 0
                Dim blnIncludeMullInLength As Boolean
                For Each oMull As WeltaRia.Mull In oWindow.TopMulls
                    blnIncludeMullInLength = False
                    If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                        blnIncludeMullInLength = True
                    End If
                    If blnIncludeMullInLength Then
                        Dim dMullTotalSize As Single
                        sngStart = oWindow.StartX 'use this if there is no mull in this subgroup or start is greater than mull start
                        If oMull.StartX > oWindow.StartX Then sngStart = oMull.StartX
                        sngEnd = oWindow.EndX 'use this if there is no mull in this subgroup or end is less than mull end
                        If oMull.EndX < oWindow.EndX Then sngEnd = oMull.EndX
                        dMullTotalSize = sngEnd - sngStart
                        If dMullTotalSize > 0 Then
                            sngTotalMullLength += dMullTotalSize
                        End If
                    End If
                Next oMull
                If sngTotalMullLength > 0 Then
                    If CommonConstants.SinglesAreEqual(sngTotalMullLength, oWindow.Width) Or sngTotalMullLength > oWindow.Width Then
                        If strPartLoc.Length > 0 Then
                            strPartLoc = strPartLoc & "-T"
                        Else
                            strPartLoc = "T"
                        End If
                    End If
                End If
            End If
            ' The Else below pairs with this bottom-mull check, not with the coverage test inside
            ' it.
            If oWindow.BottomMulls.Count > 0 Then 'Mull List
                Dim sngStart As Single, sngEnd As Single, sngTotalMullLength As Single = 0
                Dim blnIncludeMullInLength As Boolean
                For Each oMull As WeltaRia.Mull In oWindow.BottomMulls
                    blnIncludeMullInLength = False
                    If oMull.MullType <> ParadigmPlus.MullTypes.None Then
                        blnIncludeMullInLength = True
                    End If
                    If blnIncludeMullInLength Then
                        Dim dMullTotalSize As Single
                        sngStart = oWindow.StartX 'use this if there is no mull in this subgroup or start is greater than mull start
                        If oMull.StartX > oWindow.StartX Then sngStart = oMull.StartX
                        sngEnd = oWindow.EndX 'use this if there is no mull in this subgroup or end is less than mull end
                        If oMull.EndX < oWindow.EndX Then sngEnd = oMull.EndX
                        dMullTotalSize = sngEnd - sngStart
                        If dMullTotalSize > 0 Then
                            sngTotalMullLength += dMullTotalSize
                        End If
                    End If
                Next oMull
                If sngTotalMullLength > 0 Then
                    If CommonConstants.SinglesAreEqual(sngTotalMullLength, oWindow.Width) Or sngTotalMullLength > oWindow.Width Then
                        If strPartLoc.Length > 0 Then
                            strPartLoc = strPartLoc & "-B"
                        Else
                            strPartLoc = "B"
                        End If
                    End If
                End If
            Else
                ' With no bottom mulls, B is listed when the ReturnFloorSillOffset custom value
                ' for the window is positive; a zero or negative offset adds nothing.
                Dim sngOffset As Single = CSSharedFunctions.CustomValue("ReturnFloorSillOffset", oWindow.ParentCommon, oWindow)
                If sngOffset > 0 Then
                    If strPartLoc.Length > 0 Then
                        strPartLoc = strPartLoc & "-B"
                    Else
                        strPartLoc = "B"
                    End If
                End If
            End If
        End If
        ' The Remove Fin instruction is added only when at least one side qualified, such as
        ' L-R-B; an empty code adds no instruction.
        If strPartLoc.Length > 0 Then
            AddNewAssembyInstruction(oAssembly, "Move Label Info-Remove Fin", strPartLoc)
        End If
    End Sub
    ''' <summary>
    ''' Common is typed Object, so Windows, MultiLevelBOM and the BOM enumerations below are
    ''' resolved late-bound at run time.
    ''' </summary>
    Private Sub GetTeutonic_ForgentExtrusionPartNumbersAndLengthsFromTrackpoint(ByVal Common As Object)
        ' A part is collected when it has a Cut Length instruction and its Part Class value is
        ' anything other than Wood Part.
        Dim trWoodPartList As New CommonLibrary.MultilevelBomPartList()
        Dim trEndCapPartList As New CommonLibrary.MultilevelBomPartList()
        Dim lngCount As Integer = 0
        ' Each window's BOM is walked four levels deep: the assembly's own parts, then child BOMs,
        ' grandchild BOMs and great-grandchild BOMs, each contributing its Parts.
        For lngCount = 0 To Common.Windows.Count - 1
            For Each trAssembly As CommonLibrary.MultilevelBom In Common.Windows(lngCount).MultiLevelBOM
                'get cut length instructions from every part from every assembly -- Level 1
                For Each trPart As CommonLibrary.MultilevelBomPart In trAssembly.Parts
                    ' Because And does not short-circuit, GetInstructionValues is called for every
                    ' part, including parts without a Cut Length instruction.
                    If trPart.Instructions.Item("Cut Length") IsNot Nothing And Not GetInstructionValues(trPart.Instructions.Item("Part Class")) = "Wood Part" Then 'Add parts to our list
                        trWoodPartList.Add(trPart)
                    End If
                Next trPart
                'Level 2
                For Each trSubAssembly As CommonLibrary.MultilevelBom In trAssembly
                    For Each trSubPart As CommonLibrary.MultilevelBomPart In trSubAssembly.Parts
                        If trSubPart.Instructions.Item("Cut Length") IsNot Nothing And Not GetInstructionValues(trSubPart.Instructions.Item("Part Class")) = "Wood Part" Then 'Add parts to our list
                            trWoodPartList.Add(trSubPart)
                        End If
                    Next trSubPart
                    For Each trSubSub As CommonLibrary.MultilevelBom In trSubAssembly
                        For Each trChildPart As CommonLibrary.MultilevelBomPart In trSubSub.Parts
                            If trChildPart.Instructions.Item("Cut Length") IsNot Nothing And Not GetInstructionValues(trChildPart.Instructions.Item("Part Class")) = "Wood Part" Then 'Add parts to our list
                                trWoodPartList.Add(trChildPart)
                            End If
                        Next trChildPart
                        ' Parts below this fourth BOM level are not collected.
                        For Each trSubSubSub As CommonLibrary.MultilevelBom In trSubSub
                            For Each trGrandChildPart As CommonLibrary.MultilevelBomPart In trSubSubSub.Parts
                                If trGrandChildPart.Instructions.Item("Cut Length") IsNot Nothing And Not GetInstructionValues(trGrandChildPart.Instructions.Item("Part Class")) = "Wood Part" Then 'Add parts to our list
                                    trWoodPartList.Add(trGrandChildPart)
                                End If
                            Next trGrandChildPart
                        Next trSubSubSub
                    Next trSubSub
                Next trSubAssembly
            Next trAssembly
        Next lngCount

        ' The Common-level BOM, outside any window, is walked only two levels: each assembly's
        ' parts and its child BOMs' parts.
        For Each trAssembly As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            'get cut length instructions from every part from every assembly -- Level 1
            For Each trPart As CommonLibrary.MultilevelBomPart In trAssembly.Parts
                If trPart.Instructions.Item("Cut Length") IsNot Nothing And Not GetInstructionValues(trPart.Instructions.Item("Part Class")) = "Wood Part" Then 'Add parts to our list
                    trWoodPartList.Add(trPart)
                End If
            Next trPart
            'Level 2
            For Each trSubAssembly As CommonLibrary.MultilevelBom In trAssembly
                For Each trSubPart As CommonLibrary.MultilevelBomPart In trSubAssembly.Parts
                    If trSubPart.Instructions.Item("Cut Length") IsNot Nothing And Not GetInstructionValues(trSubPart.Instructions.Item("Part Class")) = "Wood Part" Then 'Add parts to our list
                        trWoodPartList.Add(trSubPart)
                    End If
                Next trSubPart
            Next trSubAssembly
        Next trAssembly

        ' The Trackpoint lookup runs only when at least one part was collected, and the list it
        ' returns replaces the local list.
        If trWoodPartList.Count > 0 Then
            trWoodPartList = LookupTrackpointValue_TeutonicLinealExtrusions(Common, trWoodPartList)
        End If
    End Sub

End Class

' Builds the balance hardware for a double-hung unit's jambliner group. For each glass sash it
' works out a sash weight and a balance length, turns them into a balance callout and looks up a
' price for it. It then adds special-order balance parts, carriers and safety clips to the bill of
' materials. The single method walks the child groups of the given BOM and acts only on a group
' named "Jambliner", and only when the unit's model answer matches one fixed value. For the
' divided-lite bar product line, bar lengths found elsewhere in the window's BOM first become
' extra weight for the upper and lower sash. Instruction lists and counters are shared across
' every sash and side of the group, so the carrier choice and each later part depend on what
' earlier sashes added.
Imports WeltaRia
Imports System.Windows.Forms
Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

    ''' <summary>
    ''' SourceWindow supplies the unit's questions, dimensions, glass sub-units and BOM, and oMLB is
    ''' the parent whose children are scanned. Nothing is returned: results go in as child groups,
    ''' parts and instructions on the matching group, and as assembly instructions on the window's
    ''' "Unit" BOM.
    ''' </summary>
    Private Sub Hardware_Majesta_DHBalances(ByVal SourceWindow As Window, ByVal oMLB As CommonLibrary.MultilevelBom)

        ' Fetched once and passed unchanged to every CreatePartByLookup call below, so all parts
        ' made here share the same prefix selection.
        Dim MeasureTypePrefixSelection As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        ' Balance callouts are also written here as assembly instructions, so the unit-level BOM
        ' carries them next to the part-level instructions.
        Dim MLB_Unit As CommonLibrary.MultilevelBom = SourceWindow.MultiLevelBOM("Unit")

        ' Only a child named "Jambliner" is processed. If several children share that name, each
        ' gets its own full set of balances, carriers and clips.
        For Each subMLB As CommonLibrary.MultilevelBom In oMLB

            If subMLB.Name = "Jambliner" Then

                ' The model comes from the "Model" question on the "Unit" sub-unit. Any other
                ' model leaves the group untouched.
                Dim majestaModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                Dim seriesName As String = SourceWindow.SeriesName

                ' Both lists are created once per jambliner group and never cleared. The balance
                ' list gathers component part names for the carrier and clip parts, and the
                ' hardware list gathers callout, vendor and price instructions for balance parts.
                ' Each part created later therefore receives every instruction added before it,
                ' including those from earlier sashes and sides.
                Dim BalanceMLBInstructionsList As New CommonLibrary.MultilevelBomInstructionList
                Dim HardwareMLBInstructionsList As New CommonLibrary.MultilevelBomInstructionList

                ' The whole balance build sits inside this test, so for other models no Balance
                ' groups, carriers or clips are added.
                If majestaModel = "Majesta" Then

                    ' This is the description text passed to CreatePartByLookup. It holds the last
                    ' callout built in the side loop until it is overwritten with the carrier and
                    ' clip names at the end.
                    Dim AssemblyInstructionValue As String = ""
                    Dim carrierMaterialLength As Single = 0
                    ' This counts balances across all sashes and sides: one per side, or two when
                    ' that sash's weight is over 100. It picks the carrier part and sets the
                    ' quantity of carriers and clips.
                    Dim carrierQuantity As Integer = 0

                    ' These are kept outside the sash loop, so a callout built for one sash is
                    ' still held while a later sash is processed.
                    Dim BalanceCallOutTop2 As String = ""
                    Dim BalanceCallOutBot2 As String = ""

                    Dim doubleBalance As Boolean
                    Dim parentCommon As VSACommon = SourceWindow.ParentCommon

                    ' The grille application's back-end value decides whether bar weight is added
                    ' to the sash weights.
                    Dim productLineName As String = CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow.Grilleapp)

                    ' This is matched against the exact size strings in the Select Case below. An
                    ' unlisted size leaves both bar weights at 0.
                    Dim barSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp.Questions("Bar Size"), True, "")

                    ' The top* variables are only per-part scratch values, holding cut length and
                    ' quantity. The bottomInterior* pair ends up with the summed length times
                    ' quantity of both top bar groups. The bottomExterior* pair ends up with that
                    ' of both bottom bar groups.
                    Dim topExteriorHorizontal As Single = 0.0
                    Dim topExteriorVertical As Single = 0.0
                    Dim topInteriorHorizontal As Single = 0.0
                    Dim topInteriorVertical As Single = 0.0
                    Dim bottomInteriorHorizontal As Single = 0.0
                    Dim bottomInteriorVertical As Single = 0.0
                    Dim bottomExteriorHorizontal As Single = 0.0
                    Dim bottomExteriorVertical As Single = 0.0
                    ' calculatedWeightOfBars is added to the upper sash weight and
                    ' calculatedWeightOfBars2 to the lower. Both stay 0 outside this product line.
                    Dim calculatedWeightOfBars As Single = 0.0
                    Dim calculatedWeightOfBars2 As Single = 0.0


                    ' Bar weight is computed only when the product line name matches this string
                    ' exactly.
                    If productLineName = "Performance Divided Lites" Then
                        ' Scans two levels of the window's whole BOM, so bar groups are found
                        ' under any top-level group. A bar group that appears under two parents is
                        ' counted twice.
                        For Each gcMLB As CommonLibrary.MultilevelBom In SourceWindow.MultiLevelBOM
                            For Each multiLevelBOM_PDL As CommonLibrary.MultilevelBom In gcMLB
                                If multiLevelBOM_PDL.Name = "Top Interior PDL Bars" Then
                                    For Each currentPart As CommonLibrary.MultilevelBomPart In multiLevelBOM_PDL.Parts
                                        ' A part whose orientation is neither horizontal nor
                                        ' vertical adds nothing. Example: a horizontal part with
                                        ' cut length 20 and quantity 3 adds 60 to the horizontal
                                        ' total.
                                        If GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Horizontal" Then
                                            topInteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            ' The quantity is read as a number and multiplied with
                                            ' the cut length, so a missing or zero quantity adds
                                            ' nothing for that part.
                                            topExteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomInteriorHorizontal += topInteriorHorizontal * topExteriorHorizontal
                                        ElseIf GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Vertical" Then
                                            topInteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomInteriorVertical += topInteriorVertical * topExteriorVertical
                                        End If
                                    Next
                                ElseIf multiLevelBOM_PDL.Name = "Top Exterior PDL Bars" Then
                                    ' Exterior top bars go into the same totals as interior top
                                    ' bars, so the upper sash weight covers bars on both faces.
                                    For Each currentPart As CommonLibrary.MultilevelBomPart In multiLevelBOM_PDL.Parts
                                        If GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Horizontal" Then
                                            topInteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomInteriorHorizontal += topInteriorHorizontal * topExteriorHorizontal
                                        ElseIf GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Vertical" Then
                                            topInteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomInteriorVertical += topInteriorVertical * topExteriorVertical
                                        End If
                                    Next
                                ElseIf multiLevelBOM_PDL.Name = "Bottom Interior PDL Bars" Then
                                    ' Bottom bar groups, interior and exterior alike, feed the
                                    ' second pair of totals, which becomes the lower sash's extra
                                    ' weight.
                                    For Each currentPart As CommonLibrary.MultilevelBomPart In multiLevelBOM_PDL.Parts
                                        If GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Horizontal" Then
                                            topInteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomExteriorHorizontal += topInteriorHorizontal * topExteriorHorizontal
                                        ElseIf GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Vertical" Then
                                            topInteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomExteriorVertical += topInteriorVertical * topExteriorVertical
                                        End If
                                    Next
                                ElseIf multiLevelBOM_PDL.Name = "Bottom Exterior PDL Bars" Then
                                    ' The same as the interior bottom group: horizontal and
                                    ' vertical lengths are kept apart here, but they are simply
                                    ' added together in the weight formula.
                                    For Each currentPart As CommonLibrary.MultilevelBomPart In multiLevelBOM_PDL.Parts
                                        If GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Horizontal" Then
                                            topInteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorHorizontal = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomExteriorHorizontal += topInteriorHorizontal * topExteriorHorizontal
                                        ElseIf GetInstructionValues(currentPart.Instructions("Part Orientation")) = "Vertical" Then
                                            topInteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Cut Length"))
                                            topExteriorVertical = GetInstructionValues_Numeric(currentPart.Instructions("Quantity"))

                                            bottomExteriorVertical += topInteriorVertical * topExteriorVertical
                                        End If
                                    Next
                                End If
                            Next
                        Next
                        ' Every size uses the same formula with its own factor: total length
                        ' divided by 12, times the factor. Example: 5/8 bars with top totals of 84
                        ' horizontal and 60 vertical give (84 + 60) / 12 * 0.151 = 1.812. The case
                        ' strings end in an inch mark, written as a doubled quote.
                        Select Case barSize
                            Case "5/8"""
                                calculatedWeightOfBars = (((bottomInteriorVertical + bottomInteriorHorizontal) / 12) * 0.151)
                                calculatedWeightOfBars2 = (((bottomExteriorVertical + bottomExteriorHorizontal) / 12) * 0.151)
                            Case "7/8"""
                                calculatedWeightOfBars = (((bottomInteriorVertical + bottomInteriorHorizontal) / 12) * 0.2015)
                                calculatedWeightOfBars2 = (((bottomExteriorVertical + bottomExteriorHorizontal) / 12) * 0.2015)
                            Case "1 1/8"""
                                calculatedWeightOfBars = (((bottomInteriorVertical + bottomInteriorHorizontal) / 12) * 0.2535)
                                calculatedWeightOfBars2 = (((bottomExteriorVertical + bottomExteriorHorizontal) / 12) * 0.2535)
                            Case "1 3/4"""
                                calculatedWeightOfBars = (((bottomInteriorVertical + bottomInteriorHorizontal) / 12) * 0.4115)
                                calculatedWeightOfBars2 = (((bottomExteriorVertical + bottomExteriorHorizontal) / 12) * 0.4115)
                            Case "2 1/4"""
                                calculatedWeightOfBars = (((bottomInteriorVertical + bottomInteriorHorizontal) / 12) * 0.518)
                                calculatedWeightOfBars2 = (((bottomExteriorVertical + bottomExteriorHorizontal) / 12) * 0.518)
                        End Select
                    End If

                    ' Each glass sub-unit of the window is handled as one sash and gets its own
                    ' "Balance" group under the jambliner group, before any part is added to that
                    ' group.
                    For Each sashWindow As Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")

                        Dim balanceMLB As New CommonLibrary.MultilevelBom("Balance", 1)
                        balanceMLB.Description = "Balance"

                        subMLB.Add(balanceMLB)

                        ' These are reset for each sash. balanceWeight is set only for the upper
                        ' sash and balanceLength only for the lower, where it holds the lower
                        ' sash's weight. At most one of them is nonzero for any sash, which the
                        ' later threshold tests rely on.
                        Dim balanceWeight As Single = 0.0
                        Dim balanceLength As Single = 0.0

                        If sashWindow.SubUnitName = "Upper Glass" Then
                            If productLineName = "Performance Divided Lites" Then
                                ' For bars, the bar weight is added and the sum rounded up to one
                                ' decimal. Example: 41.23 + 1.812 = 43.042, which rounds up to
                                ' 43.1. Without bars the custom value is used as returned, with no
                                ' rounding.
                                balanceWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, SourceWindow) + calculatedWeightOfBars
                                balanceWeight = SharedLibrary.MathHelpers.Round(balanceWeight, 1, CommonLibrary.GeneralMath.RoundDirection.Up)

                                ' This instruction sits on the sash's Balance group itself, apart
                                ' from the shared hardware list.
                                balanceMLB.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Top Sash Weight", balanceWeight))
                            Else
                                balanceWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, SourceWindow)
                                balanceMLB.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Top Sash Weight", balanceWeight))
                            End If
                        ElseIf sashWindow.SubUnitName = "Lower Glass" Then
                            If productLineName = "Performance Divided Lites" Then
                                ' This mirrors the upper sash, using the bottom-sash custom value
                                ' and the bottom bar weight.
                                balanceLength = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow) + calculatedWeightOfBars2
                                balanceLength = SharedLibrary.MathHelpers.Round(balanceLength, 1, CommonLibrary.GeneralMath.RoundDirection.Up)

                                balanceMLB.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Bottom Sash Weight", balanceLength))
                            Else
                                balanceLength = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow)
                                balanceMLB.Instructions.Add(New CommonLibrary.MultilevelBomInstruction("Bottom Sash Weight", balanceLength))
                            End If
                        End If

                        ' Component segments come from the sash's first glass, shaped by window
                        ' type and facing, with lengths computed and then rotated. Each segment's
                        ' orientation decides below whether a balance is made for it.
                        Dim multCompSegs() As CompSegment = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(sashWindow.glass(0).GlassSegments, sashWindow.WindowType, sashWindow.Facing), Nothing)
                        multCompSegs = CSSharedFunctions.RotateCompSegments(multCompSegs)
                        Dim currentCompSettings2 As New CompSettings

                        ' For a radius-in-square-out unit, the upper sash's segments are replaced
                        ' by those of a RadiusBoth parametric shape. The shape is built from the
                        ' sash's start point, width and height, so its side segments follow that
                        ' outline instead of the glass.
                        Dim isRadiusCircle As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(SourceWindow)
                        If isRadiusCircle = True And sashWindow.SubUnitName = "Upper Glass" Then
                            Dim c As GeneralShapeParametric

                            c = Nothing
                            c = New GeneralShapeParametric
                            Dim sashGSP As New WeltaRia.Window

                            c.Shape = ExtendedShapes.RadiusBoth
                            c.StartX = sashWindow.StartX
                            c.StartY = sashWindow.StartY
                            c.Width = sashWindow.Width
                            c.Height = sashWindow.Height
                            c.GenerateComponentsFromShape()
                            sashGSP.ADP = c
                            ' The new shape is wrapped in a window and put in a one-item window
                            ' list, and the segments returned for that list replace multCompSegs.
                            multCompSegs = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New ParadigmPlus.WindowList(New ParadigmPlus.Window() {sashGSP}), True, True, False)
                        End If

                        ' If no segments come back, this sash adds no balance part, no carrier
                        ' count and no price. Its empty Balance group stays attached.
                        If (multCompSegs IsNot Nothing) Then
                            For Each Item As CompSegment In multCompSegs
                                Dim orientation As String = Item.Orientation.ToString
                                Dim glassLocationIncrementX2 As Single = 0.0
                                Dim glassLocationIncrementY2 As Single = 0.0

                                ' The same spacer value is passed for both axes; only the
                                ' increments change by window shape and sash.
                                Dim glassLocationSpacer2 As Single = 1.9297

                                ' Only segments whose orientation text is LeftSide or RightSide
                                ' produce a balance, carrier count and price. Every other segment
                                ' is skipped.
                                Select Case orientation
                                    Case "LeftSide", "RightSide"
                                        Dim resultLengthCutNewSash As Single = 0.0
                                        ' Angled, bullnose and square-in shapes share one set of
                                        ' offsets. For example, the upper sash uses X -3.15625 and
                                        ' Y 0, and the lower uses 2.5 on both axes.
                                        If SourceWindow.Shape = WindowTypes.ApproxAngleGeneral Then
                                            Select Case sashWindow.SubUnitName

                                                Case "Upper Glass"
                                                    glassLocationIncrementX2 = -3.15625
                                                    glassLocationIncrementY2 = 0.0

                                                Case "Lower Glass"
                                                    glassLocationIncrementX2 = 2.5
                                                    glassLocationIncrementY2 = 2.5

                                            End Select
                                        ElseIf SourceWindow.Shape = WindowTypes.Bullnose Then
                                            Select Case sashWindow.SubUnitName

                                                Case "Upper Glass"
                                                    glassLocationIncrementX2 = -3.15625
                                                    glassLocationIncrementY2 = 0.0

                                                Case "Lower Glass"
                                                    glassLocationIncrementX2 = 2.5
                                                    glassLocationIncrementY2 = 2.5

                                            End Select
                                        ElseIf SourceWindow.Shape = WindowTypes.SquareIn Then
                                            Select Case sashWindow.SubUnitName

                                                Case "Upper Glass"
                                                    glassLocationIncrementX2 = -3.15625
                                                    glassLocationIncrementY2 = 0.0

                                                Case "Lower Glass"
                                                    glassLocationIncrementX2 = 2.5
                                                    glassLocationIncrementY2 = 2.5

                                            End Select
                                        Else
                                            ' All other shapes start from smaller offsets, which
                                            ' the height check below can still override.
                                            Select Case sashWindow.SubUnitName

                                                Case "Upper Glass"
                                                    glassLocationIncrementX2 = -2.15625
                                                    glassLocationIncrementY2 = 1.15625

                                                Case "Lower Glass"
                                                    glassLocationIncrementX2 = 2.0
                                                    glassLocationIncrementY2 = 2.0

                                            End Select

                                            ' The height check runs only in this fallback branch,
                                            ' so a shaped window taller than 125 keeps its offsets
                                            ' above. Example: a window 130 high gives its lower
                                            ' sash X 5 and Y -12 instead of 2 and 2.
                                            Dim windowHeight As Single = SourceWindow.Height
                                            If windowHeight > 125 Then
                                                Select Case sashWindow.SubUnitName

                                                    Case "Upper Glass"
                                                        glassLocationIncrementX2 = 2.0
                                                        glassLocationIncrementY2 = -15

                                                    Case "Lower Glass"
                                                        glassLocationIncrementX2 = 5.0
                                                        glassLocationIncrementY2 = -12

                                                End Select
                                            End If
                                        End If

                                        ' A temporary group exists only so that a throwaway part
                                        ' can be created in it. The cut length the geometry gives
                                        ' for this segment with the offsets above is then read
                                        ' back; the group is not attached to subMLB here.
                                        Dim ClipBalanceMLB As New CommonLibrary.MultilevelBom("Temp Asssembly", 1)

                                        ' Only the two increments and the spacer are filled in.
                                        ' The resulting settings in currentCompSettings2 drive the
                                        ' temporary part created next.
                                        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, glassLocationIncrementX2, glassLocationSpacer2, glassLocationIncrementY2, glassLocationSpacer2, "", "", "", "", "", "", "", "", "", "", "", "", "", "", currentCompSettings2)

                                        If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, currentCompSettings2, sashWindow, ClipBalanceMLB, multCompSegs, Item, HardwareMLBInstructionsList) = True Then
                                            ' The cut length of the last part added is rounded
                                            ' down to one decimal. If the call returns False, the
                                            ' length stays 0, and that 0 still flows into the
                                            ' callout and the price lookup.
                                            resultLengthCutNewSash = SharedLibrary.MathHelpers.Round(GetInstructionValues_Numeric(ClipBalanceMLB.Parts(ClipBalanceMLB.Parts.Count - 1).Instructions("Cut Length")), 1, CommonLibrary.GeneralMath.RoundDirection.Down)
                                        End If

                                        ' Example: a cut of 63.47 becomes 63.4 after rounding,
                                        ' then 60 here.
                                        If resultLengthCutNewSash > 60 Then
                                            resultLengthCutNewSash = 60
                                        End If

                                        ' Either dimension may be absent. Each is checked for
                                        ' Nothing before use.
                                        Dim sashSplit As Dimension = SourceWindow.Dimensions("Sash Split")
                                        Dim customSashSplit As Dimension = SourceWindow.Dimensions("Custom Sash Split")

                                        ' For the lower sash, a split answer containing "Reverse",
                                        ' or "Custom" with a custom value under 50, replaces the
                                        ' geometry result. Matching is by substring of the
                                        ' back-end name. A missing custom dimension only blocks
                                        ' the custom case.
                                        If sashSplit IsNot Nothing AndAlso sashSplit.CurrentAnswer IsNot Nothing Then
                                            If sashSplit.CurrentAnswer.BackendName.Contains("Reverse") OrElse _
                                            (sashSplit.CurrentAnswer.BackendName.Contains("Custom") AndAlso (customSashSplit IsNot Nothing AndAlso customSashSplit.Value < 50)) Then

                                                If sashWindow.SubUnitName = "Lower Glass" Then
                                                    ' Example: a lower sash 40 high gives 43.75, which
                                                    ' rounds down to 43.7. It is capped at 60 as before.
                                                    resultLengthCutNewSash = CSng(SharedLibrary.MathHelpers.Round((sashWindow.Height + 3.75), 1, CommonLibrary.GeneralMath.RoundDirection.Down))

                                                    If resultLengthCutNewSash > 60 Then
                                                        resultLengthCutNewSash = 60
                                                    End If

                                                End If
                                            End If
                                        End If

                                        ' Example: an upper sash at 62.3 and a lower sash at
                                        ' 110.4, each with two sides, give 1 + 1 + 2 + 2 = 6.
                                        If balanceWeight > 100 Or balanceLength > 100 Then
                                            carrierQuantity += 2
                                        Else
                                            carrierQuantity += 1
                                        End If

                                        Dim CounterWeightCode As String = ""
                                        Dim intWeightValue As Single = 0.0
                                        Dim intResult As Single = 0.0
                                        Dim counterWeight As String = ""
                                        Dim counterWeightNumber As Single = 0.0
                                        Dim intLabelNumber As String = ""


                                        ' The callout text is "UL", then the length, a dash and
                                        ' the weight. Above 100 the weight is halved and rounded
                                        ' up, matching the second balance part added below for
                                        ' such a sash.
                                        If sashWindow.SubUnitName = "Upper Glass" Then
                                            BalanceCallOutTop2 = "UL"
                                            BalanceCallOutTop2 &= resultLengthCutNewSash
                                            BalanceCallOutTop2 &= "-"
                                            If balanceWeight > 100 Then
                                                ' Example: length 35.5 and weight 121.3 give 60.65,
                                                ' which rounds up to 60.7, so the callout is
                                                ' "UL35.5-60.7".
                                                Dim intDivided As Single = SharedLibrary.MathHelpers.Round((balanceWeight / 2), 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                                                BalanceCallOutTop2 &= intDivided
                                            Else
                                                BalanceCallOutTop2 &= balanceWeight
                                            End If
                                            ' After this loop, AssemblyInstructionValue is the
                                            ' callout plus a side label: LH for LeftSide, RH for
                                            ' RightSide. intLabelNumber is the attribute group for
                                            ' the price query.
                                            For Each intCharValue As Char In BalanceCallOutTop2
                                                CounterWeightCode = intCharValue
                                                AssemblyInstructionValue = BalanceCallOutTop2
                                                If orientation = "LeftSide" Then
                                                    AssemblyInstructionValue &= " Balance Top Sash LH"
                                                ElseIf orientation = "RightSide" Then
                                                    AssemblyInstructionValue &= " Balance Top Sash RH"
                                                End If
                                                ' "401" is chosen above 100 and at or below 80;
                                                ' "400" is chosen only for weights over 80 up to
                                                ' 100. Example: 92 gives "400", while 75 and 121.3
                                                ' both give "401".
                                                If balanceWeight > 100 Then
                                                    intLabelNumber = "401"
                                                ElseIf balanceWeight <= 80 Then
                                                    intLabelNumber = "401"
                                                Else
                                                    intLabelNumber = "400"
                                                End If
                                            Next
                                            ' Only the right side adds a component name to the
                                            ' carrier list, so the left side of a sash adds none.
                                            If orientation = "RightSide" Then
                                                BalanceMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", AssemblyInstructionValue))
                                            End If
                                        ElseIf sashWindow.SubUnitName = "Lower Glass" Then
                                            ' The lower sash builds its callout the same way, from
                                            ' balanceLength, which holds the lower sash weight.
                                            BalanceCallOutBot2 = "UL"
                                            BalanceCallOutBot2 &= resultLengthCutNewSash
                                            BalanceCallOutBot2 &= "-"
                                            ' Example: 110.4 halves to 55.2, so with length 43.7
                                            ' the callout is "UL43.7-55.2".
                                            If balanceLength > 100 Then
                                                Dim intDivided As Single = SharedLibrary.MathHelpers.Round((balanceLength / 2), 1, CommonLibrary.GeneralMath.RoundDirection.Up)
                                                BalanceCallOutBot2 &= intDivided
                                            Else
                                                BalanceCallOutBot2 &= balanceLength
                                            End If
                                            For Each intCharValue As Char In BalanceCallOutBot2
                                                CounterWeightCode = intCharValue
                                                AssemblyInstructionValue = BalanceCallOutBot2
                                                If orientation = "LeftSide" Then
                                                    AssemblyInstructionValue &= " Balance Bottom Sash LH"
                                                ElseIf orientation = "RightSide" Then
                                                    AssemblyInstructionValue &= " Balance Bottom Sash RH"
                                                End If
                                                ' The same thresholds as the upper sash, applied to
                                                ' the lower sash weight.
                                                If balanceLength > 100 Then
                                                    intLabelNumber = "401"
                                                ElseIf balanceLength <= 80 Then
                                                    intLabelNumber = "401"
                                                Else
                                                    intLabelNumber = "400"
                                                End If
                                            Next
                                            If orientation = "RightSide" Then
                                                BalanceMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", AssemblyInstructionValue))
                                            End If
                                        End If

                                        ' This holds the price as text. It starts as "0" and stays
                                        ' "0" when no row matches; when several rows match, the
                                        ' last one wins.
                                        Dim intCounterWeightNumber As String
                                        Dim intAttributeValue As String

                                        intCounterWeightNumber = (0)
                                        intAttributeValue = "Majesta Balance"
                                        ' Rows are drawn from the attribute group chosen above
                                        ' together with the fixed Attr1 value.
                                        ' FillAttributeDataset fills dtCounter2.
                                        Dim criteria2 As String = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & intLabelNumber & " AND Attr1 = '" & intAttributeValue & "'"
                                        Dim dtCounter2 As DataTable = Nothing
                                        FillAttributeDataset(criteria2, dtCounter2)
                                        ' Rows in group "400" must match both length (Attr2) and
                                        ' weight (Attr3) exactly as Singles. A weight of 92.3
                                        ' therefore needs a row holding that same value. Other
                                        ' groups match on length alone.
                                        If intLabelNumber = "400" Then
                                            For Each rowItem2 As DataRow In dtCounter2.Rows
                                                If rowItem2 IsNot Nothing Then
                                                    ' Only rows whose Attr2 and Attr3 both parse as
                                                    ' numbers are compared. AttrValue becomes the price
                                                    ' on a match.
                                                    Dim intCounter2 As Single = rowItem2("Attr2")
                                                    Dim intValue2 As Single = rowItem2("Attr3")
                                                    Dim intPriceValue2 As Single = rowItem2("AttrValue")
                                                    If Single.TryParse(rowItem2("Attr2"), intCounter2) And Single.TryParse(rowItem2("Attr3"), intValue2) Then
                                                        If sashWindow.SubUnitName = "Upper Glass" Then
                                                            If intCounter2 = resultLengthCutNewSash And intValue2 = balanceWeight Then
                                                                intCounterWeightNumber = intPriceValue2
                                                            End If
                                                        ElseIf sashWindow.SubUnitName = "Lower Glass" Then
                                                            If intCounter2 = resultLengthCutNewSash And intValue2 = balanceLength Then
                                                                intCounterWeightNumber = intPriceValue2
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Else
                                            ' Here the weight is ignored, so each length has one
                                            ' price regardless of weight within the group.
                                            For Each rowItem2 As DataRow In dtCounter2.Rows
                                                If rowItem2 IsNot Nothing Then
                                                    Dim intCounter2 As Single = rowItem2("Attr2")
                                                    Dim intPriceValue2 As Single = rowItem2("AttrValue")
                                                    If intCounter2 = resultLengthCutNewSash Then
                                                        intCounterWeightNumber = intPriceValue2
                                                    End If
                                                End If
                                            Next
                                        End If

                                        If sashWindow.SubUnitName = "Upper Glass" Then
                                            Dim intVendorPartNumber As String = ""
                                            intVendorPartNumber = BalanceCallOutTop2
                                            intVendorPartNumber &= ", Gray"
                                            ' Each upper-sash side appends a callout, a vendor, a
                                            ' purchase description (callout plus ", Gray"), a
                                            ' vendor part, equal price and cost, and a lead time
                                            ' of "10" to the shared list. The callout is also
                                            ' written to the unit BOM.
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Top Sash Balance Callout", BalanceCallOutTop2))
                                            AddNewAssemblyInstruction(MLB_Unit, "Top Sash Balance Callout", BalanceCallOutTop2)
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor", "Caldwell Mfg"))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("PurchaseDescription", intVendorPartNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor Part", BalanceCallOutTop2))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Price", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Cost", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Purchased Leadtime", "10"))

                                        ElseIf sashWindow.SubUnitName = "Lower Glass" Then
                                            Dim intVendorPartNumber As String = ""
                                            intVendorPartNumber = BalanceCallOutBot2
                                            intVendorPartNumber &= ", Gray"
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Bottom Sash Balance Callout", BalanceCallOutBot2))
                                            ' The lower sash writes the same set under bottom-sash
                                            ' names, again adding to the list that already holds
                                            ' earlier entries.
                                            AddNewAssemblyInstruction(MLB_Unit, "Bottom Sash Balance Callout", BalanceCallOutBot2)

                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor", "Caldwell Mfg"))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("PurchaseDescription", intVendorPartNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor Part", BalanceCallOutBot2))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Price", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Cost", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Purchased Leadtime", "10"))
                                        End If

                                        ' One balance part per side goes into this sash's Balance
                                        ' group. It is described by the text built above and
                                        ' receives the whole shared instruction list so far.
                                        CreatePartByLookup(balanceMLB, "Hardware", "BBL", "Balances-Caldwell", AssemblyInstructionValue, 1, "", "Balance", MeasureTypePrefixSelection, HardwareMLBInstructionsList, Nothing)
                                        ' The part just added is flagged as a special order. The
                                        ' last index is used because CreatePartByLookup appends to
                                        ' balanceMLB.Parts.
                                        If (balanceMLB.Parts(balanceMLB.Parts.Count - 1) IsNot Nothing) Then
                                            balanceMLB.Parts(balanceMLB.Parts.Count - 1).SpecialOrder = True
                                        End If

                                        ' A sash over 100 gets a second balance with the same
                                        ' callout and price, under a "Callout 2" name. Only one
                                        ' branch can match, because each sash sets just one of the
                                        ' two weights.
                                        If balanceWeight > 100 Then
                                            Dim intVendorPartNumber2 As String = ""
                                            intVendorPartNumber2 = BalanceCallOutTop2
                                            intVendorPartNumber2 &= ", Gray"

                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Top Sash Balance Callout 2", BalanceCallOutTop2))
                                            AddNewAssemblyInstruction(MLB_Unit, "Top Sash Balance Callout 2", BalanceCallOutTop2)
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor", "Caldwell Mfg"))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("PurchaseDescription", intVendorPartNumber2))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor Part", BalanceCallOutTop2))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Price", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Cost", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Purchased Leadtime", "10"))

                                            ' The second part is created after the "Callout 2"
                                            ' entries, so its instruction list carries both the
                                            ' first and second callout sets.
                                            CreatePartByLookup(balanceMLB, "Hardware", "BBL", "Balances-Caldwell", AssemblyInstructionValue, 1, "", "Balance", MeasureTypePrefixSelection, HardwareMLBInstructionsList, Nothing)
                                            If (balanceMLB.Parts(balanceMLB.Parts.Count - 1) IsNot Nothing) Then
                                                balanceMLB.Parts(balanceMLB.Parts.Count - 1).SpecialOrder = True
                                            End If
                                        ElseIf balanceLength > 100 Then
                                            Dim intVendorPartNumber2 As String = ""
                                            intVendorPartNumber2 = BalanceCallOutBot2
                                            intVendorPartNumber2 &= ", Gray"

                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Bottom Sash Balance Callout 2", BalanceCallOutBot2))
                                            AddNewAssemblyInstruction(MLB_Unit, "Bottom Sash Balance Callout 2", BalanceCallOutBot2)
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor", "Caldwell Mfg"))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("PurchaseDescription", intVendorPartNumber2))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Vendor Part", BalanceCallOutBot2))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Price", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Cost", intCounterWeightNumber))
                                            HardwareMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Purchased Leadtime", "10"))

                                            ' Lower-sash counterpart: the second part also goes
                                            ' into this sash's Balance group and is flagged as a
                                            ' special order.
                                            CreatePartByLookup(balanceMLB, "Hardware", "BBL", "Balances-Caldwell", AssemblyInstructionValue, 1, "", "Balance", MeasureTypePrefixSelection, HardwareMLBInstructionsList, Nothing)
                                            If (balanceMLB.Parts(balanceMLB.Parts.Count - 1) IsNot Nothing) Then
                                                balanceMLB.Parts(balanceMLB.Parts.Count - 1).SpecialOrder = True
                                            End If
                                        End If

                                End Select
                            Next
                        End If
                    Next

                    ' The carrier choice uses the total across all sashes: 4 or fewer takes the
                    ' single carrier part, more takes the double. The quantity is the total
                    ' itself. Example: two sashes at or under 100, with two sides each, give 4, so
                    ' a single carrier with quantity 4.
                    If carrierQuantity <= 4 Then
                        AssemblyInstructionValue = "Single Carrier"
                        BalanceMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Single Carrier"))
                        ' The carrier is added directly to the jambliner group, not to a sash's
                        ' Balance group, with the carrier list built up across all sashes.
                        CreatePartByLookup(subMLB, "Hardware", "BHDMJ", "5145820", AssemblyInstructionValue, carrierQuantity, "", "Carrier", MeasureTypePrefixSelection, BalanceMLBInstructionsList, Nothing)
                    Else
                        AssemblyInstructionValue = "Double Carrier"
                        BalanceMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Double Carrier"))
                        ' Example: the 6 from the mixed-weight case above selects the double
                        ' carrier with quantity 6.
                        CreatePartByLookup(subMLB, "Hardware", "BHDMJ", "5145880", AssemblyInstructionValue, carrierQuantity, "", "Carrier", MeasureTypePrefixSelection, BalanceMLBInstructionsList, Nothing)
                    End If

                    ' Safety clips use the same quantity as the carriers. Their component name is
                    ' appended after the carrier's, so the clip part also receives the carrier
                    ' entry and every right-side callout name.
                    AssemblyInstructionValue = "Balance Safety Clips"
                    BalanceMLBInstructionsList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Balance Safety Clips"))
                    CreatePartByLookup(subMLB, "Hardware", "BHDMJ", "5144510", AssemblyInstructionValue, carrierQuantity, "", "Carrier", MeasureTypePrefixSelection, BalanceMLBInstructionsList, Nothing)

                End If
            End If
        Next
    End Sub

End Class

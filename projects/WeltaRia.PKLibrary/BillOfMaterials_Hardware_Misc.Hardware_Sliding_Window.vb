' Adds sliding-window hardware, seals and frame accessories to a multilevel bill of materials. The
' questionnaire answers and sliding layout of SourceWindow are read once at the start. Then each
' node of oMLB is visited. Nodes whose name contains "Sash" get parts chosen by whether that sash
' counts as inner or outer and as active or stationary. The node named exactly "Frame" gets weep
' covers, gaskets, stops, spacers and opening control devices. Every part goes through
' CreatePartByLookup with the same oMLBI instruction list and bSquare code, and quantities come
' from thresholds on the frame size or the sash OSM sizes.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PKLibrary
Imports ZALDETIA.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Only nodes with "Sash" anywhere in their name, or named exactly "Frame", receive parts;
    ''' every other node is passed over without change.
    ''' </summary>
    Private Sub Hardware_Sliding_Window(ByVal SourceWindow As WeltaRia.Window, ByVal oMLB As TormeVex.MultilevelBom)

        Dim bQuad As Boolean, bDouble As Boolean, bSingle As Boolean, bTriple As Boolean, bHandingFromBack As String
        Dim bUltra As Boolean, bVistaLuxe As Boolean, bReversOper As String, bLiftRail As String, bBaseFrameHt As Single, bBaseFrameWd As Single, bQuestion As String
        Dim oListF As QuestionList, bMultiplier As Single, bPull As String, bPullArrangement As String, oMLBI As MultilevelBomInstructionList, oB As MultilevelBom
        Dim bLuxeWdCL As Single, bLuxeWdR As Single, bLuxeWdL As Single, bOSMHt As Single, bQty As Single, bVAm As String, bSquare As String
        Dim bPartNo As String, bSash As String

        Dim QG As QuestionGroup

        bUltra = (SourceWindow.SeriesName.ToString = "Ultra Series")
        bVistaLuxe = (SourceWindow.SeriesName.ToString = "VistaLuxe Collection")
        ' QG is used only to build the custom hardware color list that goes with the "Custom
        ' Hardware Color" choices below.
        QG = SourceWindow.QuestionGroups("Hardware-Accessories")
        bLiftRail = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        bSingle = CC_IsSingleSliding(SourceWindow)
        bDouble = CC_IsDoubleSliding(SourceWindow)
        bTriple = CC_IsTripleSliding(SourceWindow)
        bQuad = CC_IsQuadSliding(SourceWindow)
        ' The handing code does three jobs: it forces reverse operation for FA and AR, picks the
        ' quad layout (SAAS or ASSA), and picks the left or right opening control device on the
        ' frame.
        bHandingFromBack = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        bSquare = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        bReversOper = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation", True, "")
        ' A blank Reverse Operation answer counts as "No". Handing FA or AR then forces "Yes"
        ' whatever was answered, so FA with an answer of "No" still ends up reversed.
        If bReversOper = "" Then
            bReversOper = "No"
        End If
        If bHandingFromBack = "FA" Or bHandingFromBack = "AR" Then
            bReversOper = "Yes"
        End If
        ' The overall frame Width and Height set spacer, lock and keeper counts and the weep cover
        ' count. The per-sash OSM sizes set rollers, brackets and retainer clips.
        bBaseFrameWd = SourceWindow.Width
        bBaseFrameHt = SourceWindow.Height
        bPull = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        ' This list is passed only together with an empty part number, so a custom-colored part is
        ' looked up by its list rather than by a fixed number.
        oListF = CreateCustomQuestionList("Custom Hardware Color", QG)
        bPullArrangement = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Finger Pull", True, "")
        bQuestion = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware", True, "")
        ' A blank Apply Hardware answer counts as "Yes". Any other answer drops the pulls,
        ' latches, rollers, brackets, locks and keepers, but the pads, retainer clips and spacers
        ' are still added.
        If bQuestion = "" Then
            bQuestion = "Yes"
        End If
        bMultiplier = 1

        ' One instruction list is created for the whole loop and handed to every
        ' CreatePartByLookup call, so anything added to it affects all later calls in this method.
        oMLBI = New MultilevelBomInstructionList
        For Each oB In oMLB
            If oB.Name.Contains("Sash") Then
                ' All four OSM values come from the same window on every sash pass, so they do not
                ' change between sashes; only the choice of bQty depends on the node name.
                bLuxeWdL = CustomValue("CalculateLeftSashOSMWidth", SourceWindow.ParentCommon, SourceWindow)
                bLuxeWdR = CustomValue("CalculateRightSashOSMWidth", SourceWindow.ParentCommon, SourceWindow)
                bOSMHt = CustomValue("CalculateSashOSMHeight", SourceWindow.ParentCommon, SourceWindow)
                bLuxeWdCL = CustomValue("CalculateCenterSashOSMWidth", SourceWindow.ParentCommon, SourceWindow)
                ' The Center test runs last, so it wins for names that also contain Right. "Sash -
                ' Center/Right" uses the center width, "Sash - Right" uses the right width, and
                ' "Sash - Left" or "Sash - Center/Left" keep the left width.
                bQty = bLuxeWdL
                If oB.Name.Contains("Right") Then
                    bQty = bLuxeWdR
                End If
                If oB.Name.Contains("Center") Then
                    bQty = bLuxeWdCL
                End If

                ' In VB, And binds tighter than Or, which shapes this rule. A left sash is inner
                ' unless a single or double unit is reversed, or the unit is a quad with SAAS. A
                ' right sash is inner when a single or double unit is reversed, for any triple, or
                ' for a quad with ASSA. Both center sashes are inner for a quad with SAAS.
                bPartNo = "Outer Sash"
                If (oB.Name = "Sash - Left" And Not ((bSingle Or bDouble) And (bReversOper = "Yes")) And Not (bQuad And bHandingFromBack = "SAAS")) _
                    Or (oB.Name = "Sash - Right" And ((bSingle Or bDouble) And (bReversOper = "Yes") Or (bTriple Or (bQuad And bHandingFromBack = "ASSA")))) _
                    Or (oB.Name = "Sash - Center/Left" And (bQuad And bHandingFromBack = "SAAS")) _
                    Or (oB.Name = "Sash - Center/Right" And (bQuad And bHandingFromBack = "SAAS")) Then
                    bPartNo = "Inner Sash"
                End If

                ' These clauses repeat the inner-sash rule and add a double-unit clause, so every
                ' inner sash is also active. For a double with no reverse, "Sash - Left" is inner
                ' and active, while "Sash - Right" is outer but still active.
                bVAm = "Stationary"
                If (oB.Name = "Sash - Left" And Not ((bSingle Or bDouble) And (bReversOper = "Yes")) And Not (bQuad And bHandingFromBack = "SAAS")) _
                    Or (oB.Name = "Sash - Right" And ((bSingle Or bDouble) And (bReversOper = "Yes") Or (bTriple Or (bQuad And bHandingFromBack = "ASSA")))) _
                    Or (bDouble And (oB.Name = "Sash - Right" And bReversOper <> "Yes" Or (oB.Name = "Sash - Left" And bReversOper = "Yes"))) _
                    Or (oB.Name = "Sash - Center/Left" And (bQuad And bHandingFromBack = "SAAS")) _
                    Or (oB.Name = "Sash - Center/Left" And (bQuad And bHandingFromBack = "SAAS")) _
                    Or (oB.Name = "Sash - Center/Right" And (bQuad And bHandingFromBack = "SAAS")) Then
                    bVAm = "Active Sash"
                End If

                If bVAm = "Active Sash" Then

                    If bQuestion = "Yes" Then
                        ' The Finger Pull answer picks the part number, and the hardware color
                        ' answer is passed as the color. A Finger Pull value not listed among the
                        ' cases adds no pull.
                        If bPullArrangement <> "None" And bPullArrangement <> "Prep Only" Then
                            Select Case bPullArrangement
                                Case "Antique Brass"
                                    CreatePartByLookup(oB, "Hardware", "", "5168300", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Bright Brass"
                                    CreatePartByLookup(oB, "Hardware", "", "5168320", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Beige"
                                    CreatePartByLookup(oB, "Hardware", "", "5168310", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Clay (Rustic)"
                                    CreatePartByLookup(oB, "Hardware", "", "5168360", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Chrome"
                                    CreatePartByLookup(oB, "Hardware", "", "5168330", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Dull (Brushed) Chrome"
                                    CreatePartByLookup(oB, "Hardware", "", "5168340", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Matte Black"
                                    CreatePartByLookup(oB, "Hardware", "", "5168350", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Rustic Umber"
                                    CreatePartByLookup(oB, "Hardware", "", "5161150", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Satin Nickel"
                                    CreatePartByLookup(oB, "Hardware", "", "5168370", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "White"
                                    CreatePartByLookup(oB, "Hardware", "", "5168380", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, Nothing)
                                Case "Custom Hardware Color"
                                    CreatePartByLookup(oB, "Hardware", "", "", "Finger Pull", 1, bPull, "Finger Pull", bSquare, oMLBI, oListF)
                                    ' This flags the last entry of oB.Parts as special order,
                                    ' relying on the lookup just above having appended the custom
                                    ' finger pull there.
                                    oB.Parts.Item(oB.Parts.Count - 1).SpecialOrder = True
                            End Select
                        End If
                        ' Each active sash gets this set of three tilt latch parts whenever
                        ' hardware is applied, whatever the pull choice.
                        CreatePartByLookup(oB, "Molded Plastic", "", "5161970", "Tilt Latch Extended", 1, "", "Tilt Latch", bSquare, oMLBI, Nothing)
                        CreatePartByLookup(oB, "Molded Plastic", "", "5162340", "Tilt Latch Glass Filled", 1, "", "Tilt Latch", bSquare, oMLBI, Nothing)
                        CreatePartByLookup(oB, "Molded Plastic", "", "5162370", "Tilt Latch Support Plate", 1, "", "Tilt Latch", bSquare, oMLBI, Nothing)
                        ' Roller count depends on the chosen sash OSM width. A width of 33 exceeds
                        ' 32.71875 and gives 4 rollers, while exactly 32.71875 still gives 2.
                        bMultiplier = 2
                        If bQty > 32.71875 Then
                            bMultiplier = 4
                        End If
                        CreatePartByLookup(oB, "Hardware", "", "5160100", "Roller", bMultiplier, "", "Roller", bSquare, oMLBI, Nothing)

                        ' Both limits are strict and both must hold, so a width of 31 with an OSM
                        ' height of exactly 48 adds no bracket.
                        If bQty > 30 And bOSMHt > 48 Then

                            CreatePartByLookup(oB, "Hardware", "B0216", "5165070", "Slide Bracket", 1, "", "Bracket", bSquare, oMLBI, Nothing)
                        End If

                    End If
                    ' The tilt latch seal pad sits outside the Apply Hardware test, so every
                    ' active sash gets one.
                    CreatePartByLookup(oB, "Weatherstrip", "B0219", "5163480", "Seal Pad Tilt Latch", 1, "", "Pad", bSquare, oMLBI, Nothing)
                Else
                    ' Stationary sashes get 3 sill retainer clips, or 4 once the sash OSM height
                    ' exceeds 48.
                    bMultiplier = 3
                    If bOSMHt > 48 Then
                        bMultiplier = 4
                    End If
                    CreatePartByLookup(oB, "Hardware", "", "5161630", "Sill Retainer Clip", bMultiplier, "", "Retainer Clip", bSquare, oMLBI, Nothing)

                    ' Singles and SAAS quads also get stationary spacers on the sash: 2, or 3 when
                    ' the frame height exceeds 47.4375. The Frame branch adds the same part for
                    ' the same layouts.
                    If bSingle Or (bQuad And bHandingFromBack = "SAAS") Then
                        bMultiplier = 2
                        If bBaseFrameHt > 47.4375 Then
                            bMultiplier = 3
                        End If
                        CreatePartByLookup(oB, "Hardware", "", "5165730", "Spacer Stat Sash", bMultiplier, "", "Spacer", bSquare, oMLBI, Nothing)
                    End If
                End If
                ' Inner or outer is decided separately from active or stationary, so a sash gets
                ' parts from both of these branches.
                If bPartNo = "Inner Sash" Then
                    If bQuestion = "Yes" Then

                        ' Locks come as a base and a cover, one pair per sash, or two pairs once
                        ' the frame height exceeds 60.
                        bMultiplier = 1
                        If bBaseFrameHt > 60 Then
                            bMultiplier = 2
                        End If
                        ' Lock parts are chosen by hardware color. Chrome and Dull (Brushed)
                        ' Chrome have no case here, so those colors add no lock.
                        Select Case bPull
                            Case "Antique Brass"
                                CreatePartByLookup(oB, "Hardware", "", "5162130", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162210", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oB, "Hardware", "", "5162120", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162200", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Beige"
                                CreatePartByLookup(oB, "Hardware", "", "5162160", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162240", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Clay (Rustic)"
                                CreatePartByLookup(oB, "Hardware", "", "5162150", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162230", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oB, "Hardware", "", "5162100", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162180", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oB, "Hardware", "", "5162110", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162190", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oB, "Hardware", "", "5162140", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162220", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "White"
                                CreatePartByLookup(oB, "Hardware", "", "5162170", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                                CreatePartByLookup(oB, "Hardware", "", "5162250", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oB, "Hardware", "", "", "Lock Base", bMultiplier, bPull, "Lock", bSquare, oMLBI, oListF)
                                CreatePartByLookup(oB, "Hardware", "", "", "Lock Cover", bMultiplier, bPull, "Lock", bSquare, oMLBI, oListF)
                                ' Only the last part appended, the Lock Cover, is flagged as
                                ' special order; the custom Lock Base above it is left as is.
                                oB.Parts.Item(oB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    End If
                    ' The interior meeting stile bottom pad is added to every inner sash, even
                    ' when hardware is not applied.
                    CreatePartByLookup(oB, "Weatherstrip", "", "5165050", "Interior Meeting Stile Bottom Pad", 1, "", "Pad", bSquare, oMLBI, Nothing)
                Else
                    If bQuestion = "Yes" Then

                        ' Outer sashes get one keeper, or two when the frame height exceeds 60 or
                        ' the unit is a triple.
                        bMultiplier = 1
                        If bBaseFrameHt > 60 Or bTriple Then
                            bMultiplier = 2
                        End If
                        Select Case bPull
                            Case "Antique Brass"
                                CreatePartByLookup(oB, "Hardware", "", "5162290", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Bright Brass"
                                CreatePartByLookup(oB, "Hardware", "", "5162280", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Beige"
                                CreatePartByLookup(oB, "Hardware", "", "5162320", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Clay (Rustic)"
                                CreatePartByLookup(oB, "Hardware", "", "5162310", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Matte Black"
                                CreatePartByLookup(oB, "Hardware", "", "5162260", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Rustic Umber"
                                CreatePartByLookup(oB, "Hardware", "", "5162270", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Satin Nickel"
                                CreatePartByLookup(oB, "Hardware", "", "5162300", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "White"
                                CreatePartByLookup(oB, "Hardware", "", "5162330", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, Nothing)
                            Case "Custom Hardware Color"
                                CreatePartByLookup(oB, "Hardware", "", "", "Keeper", bMultiplier, bPull, "Keeper", bSquare, oMLBI, oListF)
                                oB.Parts.Item(oB.Parts.Count - 1).SpecialOrder = True
                        End Select
                    End If
                    CreatePartByLookup(oB, "Weatherstrip", "", "5165030", "Outer Meeting Stile Bottom Pad", 1, "", "Pad", bSquare, oMLBI, Nothing)
                    ' These top pads go only to stationary outer sashes. "Sash - Center" matches
                    ' both tests, so it gets a left pad and a right pad.
                    If (oB.Name = "Sash - Center" Or oB.Name = "Sash - Center/Left" Or oB.Name = "Sash - Left") And bVAm = "Stationary" Then
                        CreatePartByLookup(oB, "Weatherstrip", "", "5175160", "Outer Meeting Stile Top Left Pad", 1, "", "Pad", bSquare, oMLBI, Nothing)
                    End If
                    If (oB.Name = "Sash - Center" Or oB.Name = "Sash - Center/Right" Or oB.Name = "Sash - Right") And bVAm = "Stationary" Then
                        CreatePartByLookup(oB, "Weatherstrip", "", "5175960", "Outer Meeting Stile Top Right Pad", 1, "", "Pad", bSquare, oMLBI, Nothing)
                    End If


                End If

            ElseIf oB.Name = "Frame" Then
                ' The opening control device answer is read only for the frame node and decides
                ' the device parts at the end of this branch.
                bSash = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Opening Control Device", True, "")
                ' Weep cover count is the frame width divided by 12, rounded up by the shared
                ' rounding helper. A width of 50 gives about 4.17 before rounding.
                bMultiplier = SharedLibrary.MathHelpers.Round(bBaseFrameWd / 12, 1, GeneralMath.RoundDirection.RoundUpReal)
                CreatePartByLookup(oB, "Hardware", "", "5177490", "Weep Hole Cover", bMultiplier, "", "Weep Hole Cover", bSquare, oMLBI, Nothing)

                ' Both gasket lines use the same part number under different names, two of each
                ' per frame.
                CreatePartByLookup(oB, "Foam", "", "5161850", "Gasket Side Jamb Bottom", 2, "", "Gasket", bSquare, oMLBI, Nothing)
                CreatePartByLookup(oB, "Foam", "", "5161850", "Gasket Center Sill Cover Top", 2, "", "Gasket", bSquare, oMLBI, Nothing)
                CreatePartByLookup(oB, "Weatherstrip", "", "5165020", "Jamb Stile Bottom Pad", 2, "", "Pad", bSquare, oMLBI, Nothing)

                ' Sash travel stops are 2 per frame, except 1 for a single slider.
                bMultiplier = 2
                If bSingle Then
                    bMultiplier = 1
                End If
                CreatePartByLookup(oB, "Vinyl", "B0215", "5165060", "Sash Travel Stop", bMultiplier, "", "Sash Stop", bSquare, oMLBI, Nothing)
                ' For a SAAS quad, the frame spacer count is doubled. A frame height of 50 gives
                ' 3, and the quad then makes it 6; a single at the same height keeps 3.
                If (bSingle Or (bQuad And bHandingFromBack = "SAAS")) Then
                    bMultiplier = 2
                    If bBaseFrameHt > 47.4375 Then
                        bMultiplier = 3
                    End If
                    If bQuad Then
                        bMultiplier = bMultiplier * 2
                    End If
                    CreatePartByLookup(oB, "Hardware", "", "5165730", "Spacer Stat Sash", bMultiplier, "", "Spacer", bSquare, oMLBI, Nothing)
                End If

                ' Blank, "No" and "Prep Only" all mean no device is added.
                If bSash <> "No" And bSash <> "" And bSash <> "Prep Only" Then
                    ' The instruction goes into the shared list before the device lookups. It is
                    ' not removed in this method, so every later lookup also receives it.
                    oMLBI.Add(New MultilevelBomInstruction("Component Part Name", "Window Opening Control Device"))

                    ' And binds before Or, so both tests read as a handed single, or any triple,
                    ' or any quad. Triples and quads get both an LH and an RH device. A single
                    ' gets LH for AF and RH for FA. A double gets neither.
                    If bHandingFromBack = "AF" And bSingle Or bTriple Or bQuad Then
                        CreatePartByLookup(oB, "Hardware", "", "5172420", "Window Opening Control Device LH", 1, "", "Window Opening Control Device LH", bSquare, oMLBI, Nothing)
                    End If
                    If bHandingFromBack = "FA" And bSingle Or bTriple Or bQuad Then
                        CreatePartByLookup(oB, "Hardware", "", "5172650", "Window Opening Control Device RH", 1, "", "Window Opening Control Device RH", bSquare, oMLBI, Nothing)
                    End If
                End If

            End If
        Next
    End Sub

End Class

' Adds "Glass Label" and "Glass Location" instructions to the glass-related items of each window's
' multi-level bill of materials, so every pane carries a name such as "Upper Glass", "Panel 2" or
' "Glass 3". GlassLocationInstructions_Wood walks every window, then every BOM level, then every
' item on that level, and picks a naming rule from the item's name: glass, sash, frame,
' grille/PDL/bars, astragal or panel. Panel items reuse labels already attached to siblings on the
' same level, so the order of items within a level matters. GetModifiedGlassName is a separate
' lookup that turns those glass labels into sash names, using the first window's slider type and
' reverse-operation answer.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Flags and question answers are recomputed at the top of each window's pass, so every window
    ''' is labelled only from its own product type and answers.
    ''' </summary>
    Private Sub GlassLocationInstructions_Wood(ByVal Common As AVSACommon)
        Dim IsVDS As Boolean
        Dim IsVinyl As Boolean

        Dim IsSingleHung As Boolean
        Dim IsSingleSlide As Boolean

        Dim IsPictureSlider As Boolean

        Dim IsStileAndRailDoor As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsTransom As Boolean
        ' Holds the raw back-end answer; several branches compare it with "2 Sash in 1 Frame" to
        ' switch from position names like "Left Glass" to numbered names.
        Dim NumberofSashinTransom As String
        Dim IsOtherShape As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsMultiSlidingDoor As Boolean
        Dim ProductName As String
        For u As Integer = 0 To Common.Windows.Count() - 1
            IsVDS = CC_IsVinylDirectSet(Common.Windows(u))
            IsVinyl = CC_IsVinyl(Common.Windows(u))

            IsSingleHung = CC_IsSingleHung(Common.Windows(u))
            IsSingleSlide = CC_IsSingleSlider(Common.Windows(u))
            IsPictureSlider = CC_IsPictureSlider(Common.Windows(u))
            Dim FrameType As String = ""
            ' Stile-and-rail and multi-sliding door products are found by matching text in the
            ' product type name, not through a CC_ helper.
            IsStileAndRailDoor = (Common.Windows(u).ProductType.ToString.Contains("StileAndRailDoor"))
            IsSlidingDoor = CC_IsSlidingDoor(Common.Windows(u))
            IsTransom = (CC_IsSwingingDoorTransom(Common.Windows(u)))
            NumberofSashinTransom = GetQuestionCurrentBackEndValue(Common.Windows(u), "Unit", "Number of Sash In Transom Frame", True, "")

            IsOtherShape = (CC_IsOtherShape(Common.Windows(u)))
            IsMultiSlide = (CC_IsMultiSlide(Common.Windows(u)))
            IsMultiSlidingDoor = (Common.Windows(u).ProductType.ToString = "MultiSlidingDoor")

            ProductName = CustomString("ReturnWindowProductName", Nothing, Common.Windows(u))
            FrameType = GetQuestionCurrentBackEndValue(Common.Windows(u), "Unit", "Frame Type", True, "")
            Dim NumberOfPanelsWide As Single
            NumberOfPanelsWide = 0
            ' NumberOfPanelsWide stays 0 when the windowset has no "Number of Panels Wide" layout
            ' question. The sliding-door "Sash - Right" case and the grille right-hand case then
            ' have no panel number to use.
            If (Not (Common.Windows(u).ParentWindowset.LayoutQuestions.Item("Number of Panels Wide")) Is Nothing) Then
                NumberOfPanelsWide = Common.Windows(u).ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
            ' TotalGlassParts is set once per window, before the level loop. It therefore counts
            ' "Glass" items across all BOM levels of the window, not per level.
            Dim TotalGlassParts As Single
            Dim GlassCount As String
            TotalGlassParts = 0
            GlassCount = 0
            For j As Integer = 0 To Common.Windows(u).MultiLevelBOM.Count - 1
                ' LevelBom is the same collection the inner loop walks. The "Panel" branch
                ' searches it for siblings that already carry a matching label.
                Dim LevelBom As MultilevelBom = Common.Windows(u).MultiLevelBOM(j)


                ' The ElseIf chain is tested in order, and the first match wins. An item named
                ' both "Sash" and "Frame" is handled as a sash, and one named "Panel Frame" as a
                ' frame.
                For Each MBOM As MultilevelBom In Common.Windows(u).MultiLevelBOM(j)
                    ' Only an exact "Glass" name reaches this branch. Names that merely contain
                    ' "Glass" fall through to the later checks.
                    If MBOM.Name = "Glass" Then
                        TotalGlassParts += 1
                        GlassCount = 0

                        ' Stile-and-rail, multi-sliding, other-shape and entry-door products get
                        ' no labels or parts on their "Glass" items here.
                        If Not ((Common.Windows(u).ProductType.ToString.Contains("StileAndRailDoor")) Or (Common.Windows(u).ProductType.ToString = "MultiSlidingDoor") Or IsOtherShape Or (Common.Windows(u).ProductType.ToString.Contains("EntryDoor"))) Then
                            For Each subunit As Window In Common.Windows(u).SubUnits
                                If (subunit.SubUnitName.Contains("Glass")) Then
                                    GlassCount += 1
                                    ' Pairs the Nth "Glass" BOM item with the Nth subunit whose
                                    ' name contains "Glass". For example, for the second Glass
                                    ' item TotalGlassParts is 2, so only the second glass subunit
                                    ' matches, giving "Panel 2" and "Glass 2".
                                    If (TotalGlassParts = GlassCount) Then
                                        Dim GlassLabelValue As String = "Panel " & GlassCount
                                        Dim oInstruction As MultilevelBomInstruction
                                        oInstruction = New MultilevelBomInstruction("Glass Label", GlassLabelValue)
                                        ' A subunit named exactly "Glass" means there is one
                                        ' undivided pane, so the plain name "Glass" replaces the
                                        ' numbered label.
                                        If (subunit.SubUnitName) = "Glass" Then
                                            oInstruction.Value = "Glass"
                                        End If
                                        MBOM.Instructions.Add(oInstruction)
                                        Dim oInstruction2 As MultilevelBomInstruction
                                        oInstruction2 = New MultilevelBomInstruction("Glass Location", "Glass " & GlassCount)
                                        ' The location keeps the numbered "Glass N" form for a
                                        ' two-sash transom even when the subunit is plain "Glass",
                                        ' while the label is still overwritten.
                                        If (subunit.SubUnitName) = "Glass" And NumberofSashinTransom <> "2 Sash in 1 Frame" Then
                                            oInstruction2.Value = "Glass"
                                        End If

                                        MBOM.Instructions.Add(oInstruction2)
                                        Dim oPart As MultilevelBomPart
                                        ' Each matched glass item also gets one "Special Order
                                        ' Glass" part added alongside its two instructions.
                                        oPart = New MultilevelBomPart("Glass", 1)
                                        oPart.Description = "Special Order Glass"
                                        MBOM.Parts.Add(oPart)
                                        'GLASS PARTS NAMED AS SASH - LEFT & SASH - RIGHT
                                    End If
                                End If
                            Next
                        End If
                    ElseIf (MBOM.Name.Contains("Sash")) Then
                        ' Sash names not listed in the non-sliding Select keep this default
                        ' "Glass".
                        Dim GlassLabelValue As String = "Glass"
                        If Not IsSlidingDoor Then
                            Select Case MBOM.Name

                                Case "Sash"
                                    GlassLabelValue = "Glass"
                                Case "Sash - Top"
                                    GlassLabelValue = "Upper Glass"
                                Case "Sash - Bottom"
                                    GlassLabelValue = "Lower Glass"
                                Case "Sash - Left"
                                    GlassLabelValue = "Left Glass"
                                    If NumberofSashinTransom = "2 Sash in 1 Frame" Then
                                        GlassLabelValue = "Panel 1"
                                    End If

                                Case "Sash - Right"
                                    GlassLabelValue = "Right Glass"
                                    If NumberofSashinTransom = "2 Sash in 1 Frame" Then
                                        GlassLabelValue = "Panel 2"
                                    End If

                                Case "Sash - Center"
                                    GlassLabelValue = "Center Glass"
                                Case "Sash - Center/Left"
                                    GlassLabelValue = "Left Center Glass"
                                Case "Sash - Center/Right"
                                    GlassLabelValue = "Right Center Glass"
                                ' Numbered sashes map directly, e.g. "Sash 3" becomes "Glass 3".
                                Case "Sash 1", "Sash 2", "Sash 3", "Sash 4"
                                    GlassLabelValue = MBOM.Name.Replace("Sash", "Glass")

                            End Select
                        ElseIf IsSlidingDoor Then
                            Select Case MBOM.Name

                                Case "Sash"
                                    GlassLabelValue = "Glass"
                                Case "Sash - Left"
                                    GlassLabelValue = "Panel 1"
                                Case "Sash - Right"
                                    ' For a sliding door the right sash is the last panel. With 3
                                    ' panels wide it becomes "Panel 3". With any width other than
                                    ' 2 to 4, including the default 0, it keeps "Glass".
                                    If (NumberOfPanelsWide = 2) Then
                                        GlassLabelValue = "Panel 2"
                                    ElseIf (NumberOfPanelsWide = 3) Then
                                        GlassLabelValue = "Panel 3"
                                    ElseIf (NumberOfPanelsWide = 4) Then
                                        GlassLabelValue = "Panel 4"
                                    End If

                                Case "Sash - Center"
                                    GlassLabelValue = "Panel 2"
                                Case "Sash - Center/Left"
                                    GlassLabelValue = "Panel 2"
                                Case "Sash - Center/Right"
                                    GlassLabelValue = "Panel 3"
                                ' Any other sash name on a sliding door, such as "Sash - Top", is
                                ' treated as the first panel.
                                Case Else
                                    GlassLabelValue = "Panel 1"
                            End Select

                        End If
                        Dim oInstruction As MultilevelBomInstruction
                        oInstruction = New MultilevelBomInstruction("Glass Label", GlassLabelValue)
                        MBOM.Instructions.Add(oInstruction)
                        Dim GlassLocationValue As String
                        ' The location starts as a copy of the label. For sliding doors "Panel "
                        ' becomes "Glass ", so label "Panel 3" gets location "Glass 3". A
                        ' non-sliding two-sash transom keeps "Panel 1" for both.
                        GlassLocationValue = oInstruction.Value
                        If IsSlidingDoor = True Then
                            If GlassLocationValue.Contains("Panel ") Then
                                GlassLocationValue = GlassLocationValue.Replace("Panel ", "Glass ")
                            End If
                        End If
                        Dim oinstruction2 As MultilevelBomInstruction
                        oinstruction2 = New MultilevelBomInstruction("Glass Location", GlassLocationValue)
                        MBOM.Instructions.Add(oinstruction2)
                    ElseIf (MBOM.Name.Contains("Frame")) Then
                        ' Only direct-set frames, vinyl single-hung, single-slider or
                        ' picture-slider units, or the two direct-set product names get labels on
                        ' their frame item. Other frames are left without instructions.
                        If (IsVDS Or (IsVinyl And (IsSingleHung Or IsSingleSlide Or IsPictureSlider)) Or (Not IsVinyl And FrameType.Contains("Direct Set")) Or ProductName = "Direct Set" Or ProductName = "Direct Set Corner Units") Then
                            Dim GlassLabelValue As String = "Glass"
                            ' "Direct Set Corner Units" passes the outer test but is not matched
                            ' here. It falls through to the hung, picture or slider checks, or
                            ' keeps "Glass".
                            If IsVDS Or FrameType.Contains("Direct Set") Or ProductName = "Direct Set" Then
                                GlassLabelValue = "Glass"
                            ElseIf IsSingleHung Then
                                GlassLabelValue = "Upper Glass"
                            ElseIf IsPictureSlider Then
                                GlassLabelValue = "Center Glass"
                            ElseIf IsSingleSlide Then
                                GlassLabelValue = "Right Glass"
                                Dim ReverseOp As String
                                ' On a single slider, the answer "Yes" to "Reverse Operation"
                                ' mirrors the fixed pane from right to left.
                                ReverseOp = GetQuestionCurrentBackEndValue(Common.Windows(u), "Unit", "Reverse Operation", True, "")
                                If ReverseOp = "Yes" Then
                                    GlassLabelValue = "Left Glass"
                                End If
                            End If
                            Dim oInstruction As MultilevelBomInstruction
                            oInstruction = New MultilevelBomInstruction("Glass Label", GlassLabelValue)
                            MBOM.Instructions.Add(oInstruction)
                            Dim oinstruction2 As MultilevelBomInstruction
                            ' Frame items always get a location identical to their label.
                            oinstruction2 = New MultilevelBomInstruction("Glass Location", oInstruction.Value)
                            MBOM.Instructions.Add(oinstruction2)
                        End If

                    ElseIf (MBOM.Name.Contains("Grille")) Or (MBOM.Name.Contains("PDL")) Or (MBOM.Name.Contains("Wood Removable Bars")) Then
                        Dim GlassLabelValue As String = "Glass"
                        ' Top and Bottom are tested before any side. "Center/Left" and
                        ' "Left_Center" are tested before plain "Left", and likewise for right, so
                        ' a center-left grille is not taken as a left one.
                        If MBOM.Name.Contains("Top") Then
                            GlassLabelValue = "Upper Glass"
                        ElseIf MBOM.Name.Contains("Bottom") Then
                            GlassLabelValue = "Lower Glass"
                        ElseIf MBOM.Name.Contains("Center/Left") Or MBOM.Name.Contains("Left_Center") Then
                            GlassLabelValue = "Left Center Glass"
                            ' Stile-and-rail and multi-sliding doors number their panes, so a
                            ' center-left grille there belongs to pane 2.
                            If IsStileAndRailDoor = True Or IsMultiSlidingDoor = True Then
                                GlassLabelValue = "Glass 2"
                            End If
                        ElseIf MBOM.Name.Contains("Center/Right") Or MBOM.Name.Contains("Right_Center") Then
                            GlassLabelValue = "Right Center Glass"
                            If IsStileAndRailDoor = True Or IsMultiSlidingDoor = True Then
                                GlassLabelValue = "Glass 3"
                            End If
                        ElseIf MBOM.Name.Contains("Left") Then
                            GlassLabelValue = "Left Glass"
                            If IsStileAndRailDoor = True Or IsMultiSlidingDoor = True Or (NumberofSashinTransom = "2 Sash in 1 Frame") Then
                                GlassLabelValue = "Glass 1"
                            End If
                        ElseIf MBOM.Name.Contains("Right") Then
                            GlassLabelValue = "Right Glass"

                            If IsStileAndRailDoor = True Or IsMultiSlidingDoor = True Then
                                ' The right-hand grille on these doors takes the last pane number,
                                ' e.g. 4 panels wide gives "Glass 4". When the layout question is
                                ' absent, this gives "Glass 0".
                                GlassLabelValue = "Glass " & NumberOfPanelsWide
                            ElseIf NumberofSashinTransom = "2 Sash in 1 Frame" Then
                                GlassLabelValue = "Glass 2"
                            End If

                        ElseIf MBOM.Name.Contains("Center") Then
                            GlassLabelValue = "Center Glass"
                            If IsStileAndRailDoor = True Or IsMultiSlidingDoor = True Then
                                GlassLabelValue = "Glass 2"
                            End If
                        ElseIf (MBOM.Name.StartsWith("P1") Or MBOM.Name.StartsWith("P2") Or MBOM.Name.StartsWith("P3") Or MBOM.Name.StartsWith("P4") _
                            Or MBOM.Name.StartsWith("P5") Or MBOM.Name.StartsWith("P6") Or MBOM.Name.StartsWith("P7") Or MBOM.Name.StartsWith("P8") _
                            Or MBOM.Name.StartsWith("P9")) Then
                            Dim Panel As String = ""
                            ' Pulls the panel prefix from names like "P3 Grille", where a space at
                            ' index 2 gives "P3", or "P12 Grille", where a space at index 3 gives
                            ' "P12". Names without a space at either position leave Panel empty
                            ' and the label at "Glass".
                            If MBOM.Name.Length > 2 AndAlso (MBOM.Name.Substring(2, 1) = " ") Then
                                Panel = MBOM.Name.Substring(0, 2)
                            ElseIf MBOM.Name.Length > 3 AndAlso (MBOM.Name.Substring(3, 1) = " ") Then
                                Panel = MBOM.Name.Substring(0, 3)
                            End If
                            If (Panel.Length >= 2) And Panel.Contains("P") Then

                                Panel = Panel.Replace("P", "")
                                ' After the "P" is removed, only a numeric remainder is appended,
                                ' so "P12" yields "Glass 12".
                                If (IsNumeric(Panel)) Then
                                    GlassLabelValue = GlassLabelValue & " " & Panel
                                End If
                            End If

                        End If
                        ' A transom that is not a two-sash frame always gets the plain label
                        ' "Glass", overriding any position name chosen above.
                        If IsTransom And NumberofSashinTransom <> "2 Sash in 1 Frame" Then
                            GlassLabelValue = "Glass"
                        End If
                        Dim strGlass As String = GlassLabelValue
                        Dim oInstruction As MultilevelBomInstruction
                        oInstruction = New MultilevelBomInstruction("Glass Label", strGlass)
                        MBOM.Instructions.Add(oInstruction)
                        Dim oinstruction2 As MultilevelBomInstruction
                        oinstruction2 = New MultilevelBomInstruction("Glass Location", GlassLabelValue)
                        MBOM.Instructions.Add(oinstruction2)

                    ElseIf MBOM.Name.Contains("Astragal") Then

                        ' Astragal items are labelled only on folding doors or windows and
                        ' multi-slide units. Multi-slide units replace the question answers with
                        ' the custom left and right panel counts.
                        If CC_IsFoldingDoorOrWindow(Common.Windows(u)) Or IsMultiSlide Then
                            Dim NumberOfLeftPanels As String
                            Dim NumberofRightPanels As String
                            Dim PrimaryPanel As String

                            NumberOfLeftPanels = GetQuestionCurrentBackEndValue(Common.Windows(u), "Unit", "Number of Left Panels", True, "")

                            NumberofRightPanels = GetQuestionCurrentBackEndValue(Common.Windows(u), "Unit", "Number of Right Panels", True, "")
                            If IsMultiSlide = True Then
                                NumberOfLeftPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", Common, Common.Windows(u))
                                NumberofRightPanels = CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", Common, Common.Windows(u))
                            End If
                            PrimaryPanel = GetQuestionCurrentBackEndValue(Common.Windows(u), "Unit", "Primary Panel", True, "")
                            Dim PanelGlassCount As Integer
                            Dim primarypanelvalue As String
                            If (IsNumeric(NumberOfLeftPanels) And IsNumeric(NumberofRightPanels)) Then
                                ' Both panel counts must be numeric and greater than zero; a
                                ' one-sided unit gets no astragal label.
                                If ((CInt(NumberOfLeftPanels) > 0) And (CInt(NumberofRightPanels) > 0)) Then
                                    PanelGlassCount = NumberOfLeftPanels
                                    ' The astragal's pane is the one just past the left group when
                                    ' the primary panel is on the left. For example, 2 left panels
                                    ' with primary "Left" gives "Glass 3", while a right primary
                                    ' keeps "Glass 2".
                                    If PrimaryPanel.Contains("Left") Then
                                        PanelGlassCount += 1
                                    ElseIf PrimaryPanel = "" Then
                                        ' With no primary panel answer, an odd left count of 1, 3,
                                        ' 5 or 7 moves one pane further, so 3 left panels gives
                                        ' "Glass 4". Even counts stay at the left count.
                                        Select Case CInt(NumberOfLeftPanels)
                                            Case 1, 3, 5, 7
                                                PanelGlassCount += 1
                                        End Select

                                    End If
                                    primarypanelvalue = "Glass " & PanelGlassCount

                                    ' The label is added only if a sibling named "Panel N" exists
                                    ' on the same level. It goes on the astragal itself and gets
                                    ' no matching location instruction.
                                    For Each MBOM2 As MultilevelBom In Common.Windows(u).MultiLevelBOM(j)
                                        If (MBOM2.Name = "Panel " & PanelGlassCount) Then
                                            Dim oInstruction3 As MultilevelBomInstruction
                                            oInstruction3 = New MultilevelBomInstruction("Glass Label", primarypanelvalue)
                                            MBOM.Instructions.Add(oInstruction3)
                                            Exit For
                                        End If
                                    Next

                                End If
                            End If
                        End If
                    ElseIf MBOM.Name.Contains("Panel") Then

                        ' Copies the first sibling whose Glass Label equals this item's name, e.g.
                        ' "Panel 2". Siblings later in the level have not been labelled yet in
                        ' this pass, so only earlier ones, or labels already present, can match.
                        For Each MBOM2 As MultilevelBom In LevelBom
                            ' Siblings with no Glass Label are skipped. The location is copied
                            ' only when the matched sibling has one.
                            If Not MBOM2.Instructions("Glass Label") Is Nothing Then
                                If MBOM2.Instructions("Glass Label").Value = MBOM.Name Then
                                    Dim oInstruction As MultilevelBomInstruction
                                    oInstruction = MBOM2.Instructions("Glass Label")

                                    MBOM.Instructions.Add(oInstruction)
                                    If Not MBOM2.Instructions("Glass Location") Is Nothing Then
                                        Dim oInstruction2 As MultilevelBomInstruction
                                        oInstruction2 = MBOM2.Instructions("Glass Location")

                                        MBOM.Instructions.Add(oInstruction2)
                                    End If
                                    Exit For
                                End If
                            End If
                        Next

                    End If

                Next
            Next

        Next
    End Sub

    ''' <summary>
    ''' Maps a glass label to a sash name. Every slider flag and the reverse-operation answer come
    ''' from the first window in Common only. A label with no mapping is returned unchanged.
    ''' </summary>
    Private Function GetModifiedGlassName(ByVal Common As AVSACommon, ByVal GlassLabel As String) As String
        Dim NewGlassLabelValue As String = ""
        Dim ReverseOp As String
        ReverseOp = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Reverse Operation", True, "")
        Dim IsDoubleSlide As Boolean
        IsDoubleSlide = CC_IsDoubleSlider(Common.Windows(0))
        Dim IsSingleSlide As Boolean
        IsSingleSlide = CC_IsSingleSlider(Common.Windows(0))
        Dim IsTripleSlide As Boolean = CC_IsTripleSlider(Common.Windows(0))
        Dim IsPictureSlider As Boolean
        IsPictureSlider = CC_IsPictureSlider(Common.Windows(0))

        Select Case GlassLabel
            Case "Glass"
                NewGlassLabelValue = "Glass"
            Case "Upper Glass"
                NewGlassLabelValue = "Keeper Sash"
            Case "Lower Glass"
                NewGlassLabelValue = "Lock Sash"
            Case "Left Glass"
                ' On single and double sliders, left is the lock sash unless operation is
                ' reversed. "Right Glass" below is the mirror, so reversal swaps which side locks.
                If (IsDoubleSlide Or IsSingleSlide) Then
                    If ReverseOp <> "Yes" Then
                        NewGlassLabelValue = "Lock Sash"
                    Else
                        NewGlassLabelValue = "Keeper Sash"
                    End If
                ElseIf (IsTripleSlide Or IsPictureSlider) Then
                    NewGlassLabelValue = "Lock Sash"
                Else
                    NewGlassLabelValue = "Left Sash"
                End If
            Case "Right Glass"
                If (IsDoubleSlide Or IsSingleSlide) Then
                    If ReverseOp = "Yes" Then
                        NewGlassLabelValue = "Lock Sash"
                    Else
                        NewGlassLabelValue = "Keeper Sash"
                    End If
                ElseIf (IsTripleSlide Or IsPictureSlider) Then
                    NewGlassLabelValue = "Lock Sash"
                Else
                    NewGlassLabelValue = "Right Sash"
                End If
            Case "Center Glass"
                If (IsTripleSlide Or IsPictureSlider) Then
                    NewGlassLabelValue = "Keeper Sash"
                Else
                    NewGlassLabelValue = "Center Sash"
                End If

            Case "Left Center Glass"
                NewGlassLabelValue = "Left Center Sash"
            Case "Right Center Glass"
                NewGlassLabelValue = "Right Center Sash"
            ' Numbered labels from "Glass 1" to "Glass 17" become "Panel N". "Glass 18" and higher
            ' fall through unchanged.
            Case "Glass 1", "Glass 2", "Glass 3", "Glass 4", "Glass 5", "Glass 6", "Glass 7", "Glass 8", "Glass 9", "Glass 10", "Glass 11", "Glass 12", "Glass 13", "Glass 14", "Glass 15", "Glass 16", "Glass 17"
                NewGlassLabelValue = GlassLabel.Replace("Glass", "Panel")
        End Select

        ' An empty result means no case matched, so the input label is returned as it was.
        If NewGlassLabelValue = "" Then
            NewGlassLabelValue = GlassLabel
        End If
        Return NewGlassLabelValue
    End Function

End Class

' Walks every window in the common data and, for each node in each of its multilevel BOM groups,
' attaches "Glass Label" and "Glass Location" instructions that tie glass to the sash, panel,
' frame, grille or astragal it goes in. The label comes from the node name plus the unit's type
' flags. Wherever a location is added, it is derived from that label through GetModifiedGlassName.
' Nodes named exactly "Glass" also get a special-order glass part. The WidePanels counter runs
' across all BOM groups of one window and is reset only when the next window starts.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Returns nothing; its whole effect is what it adds to the Instructions and Parts of each
    ''' window's BOM nodes.
    ''' </summary>
    Private Sub GlassLocationInstructions_Vinyl(ByVal Common As AVSACommon)
        For i As Integer = 0 To Common.Windows.Count - 1
            ' These type flags are worked out once per window and read only by the Frame branch
            ' below.
            Dim UnitIsVinylDirectSet As Boolean = CC_IsVinylDirectSet(Common.Windows(i))
            Dim UnitIsVinyl As Boolean = CC_IsVinyl(Common.Windows(i))
            Dim UnitIsSingleHung As Boolean = CC_IsSingleHung(Common.Windows(i))
            Dim UnitIsSingleSlider As Boolean = CC_IsSingleSlider(Common.Windows(i))
            Dim UnitIsPictureSlider As Boolean = CC_IsPictureSlider(Common.Windows(i))
            Dim FramePartCode As String = ""
            Dim UnitFrameType As String
            ' The door flags decide whether grille labels use numbered "Glass N" names instead of
            ' positional ones.
            Dim IsDoorWindow As Boolean = Common.Windows(i).ProductType.ToString.Contains("StileAndRailDoor")
            Dim IsMultiSlide As Boolean = CC_IsMultiSlide(Common.Windows(i))
            Dim IsMultiSlideDoor As Boolean = Common.Windows(i).ProductType.ToString = "MultiSlidingDoor"
            Dim ProductNameForWindow As String = CustomString("ReturnWindowProductName", Nothing, Common.Windows(i))
            UnitFrameType = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Frame Type", True, "")
            Dim WidePanels As Single
            Dim NumofPanelsWide As Single = 0
            ' Falls back to 0 when the parent windowset has no "Number of Panels Wide" question,
            ' which would make a door's right grille label "Glass 0".
            If Common.Windows(i).ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then NumofPanelsWide = Common.Windows(i).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue

            Dim CommonFrameProduct As Boolean = CC_IsCommonFrameProduct(Common.Windows(i))
            ' Counts "Glass" nodes over every BOM group of this window, so the nth Glass node seen
            ' for the window is paired with the nth glass subunit.
            WidePanels = 0
            Dim Windowcount As String = 0
            ' The outer loop picks a BOM group; the inner loop visits that group's child nodes,
            ' and ParentBom keeps the group for the sibling lookup in the last branch.
            For q As Integer = 0 To Common.Windows(i).MultiLevelBOM.Count - 1
                Dim ParentBom As MultilevelBom = Common.Windows(i).MultiLevelBOM(q)

                For Each ML As MultilevelBom In Common.Windows(i).MultiLevelBOM(q)

                    ' Exact match only; names that merely contain "Glass" fall through to the
                    ' later branches.
                    If ML.Name = "Glass" Then
                        WidePanels += 1
                        ' Reset so that each Glass node recounts the glass subunits from the first
                        ' one.
                        Windowcount = 0
                        If Not Common.Windows(i).ProductType.ToString.Contains("StileAndRailDoor") And Not Common.Windows(i).ProductType.ToString = "MultiSlidingDoor" Then ' For Regular Windows
                            For Each vWindow As WeltaRia.Window In Common.Windows(i).SubUnits
                                If vWindow.SubUnitName.Contains("Glass") Then
                                    Windowcount += 1

                                    ' Example: the second Glass node has WidePanels = 2 and takes
                                    ' the second subunit whose name contains "Glass". When there
                                    ' are more Glass nodes than glass subunits, the extra nodes
                                    ' get no label.
                                    If WidePanels = Windowcount Then

                                        ' For regular windows the label is the subunit's own name,
                                        ' not a positional name.
                                        Dim mbomGlassLabelInstruction As New MultilevelBomInstruction("Glass Label", vWindow.SubUnitName.ToString)
                                        ML.Instructions.Add(mbomGlassLabelInstruction)
                                        Dim GlassLocationInstruction As New MultilevelBomInstruction("Glass Location", GetModifiedGlassName(Common, mbomGlassLabelInstruction.Value))
                                        ML.Instructions.Add(GlassLocationInstruction)

                                        Dim mbomPartItem As New MultilevelBomPart("Glass", 1)
                                        mbomPartItem.Description = "Special Order Glass"
                                        ML.Parts.Add(mbomPartItem)
                                        If CommonFrameProduct Then
                                            ' Only common-frame products also carry the unit's
                                            ' VisualIndicator as a "Unit Location ID".
                                            AddNewAssembyInstruction(ML, "Unit Location ID", Common.Windows(i).VisualIndicator)
                                        End If
                                    End If
                                End If
                            Next
                        ElseIf Common.Windows(i).ProductType.ToString.Contains("StileAndRailDoor") Or Common.Windows(i).ProductType.ToString = "MultiSlidingDoor" Then
                            ' Doors get the glass part only; their glass labels come from the
                            ' grille and astragal branches instead.
                            Dim mbomPartItem As New MultilevelBomPart("Glass", 1)
                            mbomPartItem.Description = "Special Order Glass"
                            ML.Parts.Add(mbomPartItem)
                        End If
                    ElseIf ML.Name.Contains("Sash") Or ML.Name.Contains("Panel") Then
                        ' Any name that contains "Panel" is handled here, because this test runs
                        ' before the grille and astragal tests.
                        Dim mblInstructionGlassLoc As String = "Glass"
                        'Added this for; window products with common frames, for 2 wide products.
                        Dim TwoWide As Boolean = CC_IsTwoWide(Common.Windows(i))
                        Dim ThreeWide As Boolean = CC_IsThreeWide(Common.Windows(i))
                        Dim FourWide As Boolean = CC_IsFourWide(Common.Windows(i))
                        ' Names not listed below keep the default label "Glass".
                        Select Case ML.Name
                            Case "Sash - Top" : mblInstructionGlassLoc = "Upper Glass"

                            Case "Sash - Bottom" : mblInstructionGlassLoc = "Lower Glass"

                            Case "Sash - Left" : mblInstructionGlassLoc = "Left Glass"

                            Case "Sash - Right" : mblInstructionGlassLoc = "Right Glass"

                            Case "Sash - Center" : mblInstructionGlassLoc = "Center Glass"

                            Case "Sash - Center/Left" : mblInstructionGlassLoc = "Left Center Glass"

                            Case "Sash - Center/Right" : mblInstructionGlassLoc = "Right Center Glass"

                            Case "Panel 1" : mblInstructionGlassLoc = "Left Glass"

                            ' The meaning of Panel 2 depends on the unit's width. Two wide gives
                            ' "Right Glass", three wide "Center Glass" and four wide "Left Center
                            ' Glass". If none of these flags is set, the label stays "Glass".
                            Case "Panel 2"
                                If TwoWide Then
                                    mblInstructionGlassLoc = "Right Glass"
                                ElseIf ThreeWide Then
                                    mblInstructionGlassLoc = "Center Glass"
                                ElseIf FourWide Then
                                    mblInstructionGlassLoc = "Left Center Glass"
                                End If

                            ' On a three-wide unit Panel 3 is the rightmost lite; on a four-wide
                            ' unit it sits right of center.
                            Case "Panel 3"
                                If ThreeWide Then
                                    mblInstructionGlassLoc = "Right Glass"
                                ElseIf FourWide Then
                                    mblInstructionGlassLoc = "Right Center Glass"
                                End If

                            Case "Panel 4" : mblInstructionGlassLoc = "Right Glass"


                        End Select

                        Dim mbomGlassLabelInstruction As New MultilevelBomInstruction("Glass Label", mblInstructionGlassLoc)
                        ML.Instructions.Add(mbomGlassLabelInstruction)
                        ' The location is computed from the label that was just added, so the
                        ' label has to be chosen first.
                        Dim GlassLocationInstruction As New MultilevelBomInstruction("Glass Location", GetModifiedGlassName(Common, mbomGlassLabelInstruction.Value))
                        ML.Instructions.Add(GlassLocationInstruction)


                    ElseIf ML.Name.Contains("Frame") Then
                        ' Frames receive glass instructions only for direct-set units, or for
                        ' vinyl single hung, single slider or picture slider units. Any other
                        ' frame gets nothing.
                        If UnitIsVinylDirectSet Or (UnitIsVinyl And (UnitIsSingleHung Or UnitIsSingleSlider Or UnitIsPictureSlider)) Or (Not UnitIsVinyl And UnitFrameType.Contains("Direct Set")) Or (ProductNameForWindow = "Direct Set") Or (ProductNameForWindow = "Direct Set Corner Units") Then
                            Dim mbomGlassLabel As String = "Glass"
                            ' "Direct Set Corner Units" passes the outer test but not this one.
                            ' Its label therefore comes from the single-hung, picture-slider or
                            ' slider flags, or stays "Glass" when none of them is set.
                            If UnitIsVinylDirectSet Or UnitFrameType.Contains("Direct Set") Or ProductNameForWindow = "Direct Set" Then
                                mbomGlassLabel = "Glass"
                            ElseIf UnitIsSingleHung Then
                                mbomGlassLabel = "Upper Glass"
                            ElseIf UnitIsPictureSlider Then
                                mbomGlassLabel = "Center Glass"
                            ElseIf UnitIsSingleSlider Then
                                ' Example: a single slider answered "Yes" to "Reverse Operation"
                                ' is labelled "Left Glass" instead of "Right Glass".
                                mbomGlassLabel = "Right Glass"
                                Dim ReversedOperation As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Reverse Operation", True, "")
                                If ReversedOperation = "Yes" Then
                                    mbomGlassLabel = "Left Glass"
                                End If
                            End If
                            Dim mbomGlassLabelInstruction As New MultilevelBomInstruction("Glass Label", mbomGlassLabel)
                            ML.Instructions.Add(mbomGlassLabelInstruction)
                            Dim GlassLocationInstruction As New MultilevelBomInstruction("Glass Location", GetModifiedGlassName(Common, mbomGlassLabelInstruction.Value))
                            ML.Instructions.Add(GlassLocationInstruction)
                        End If
                    ElseIf ML.Name.Contains("Grille") Or ML.Name.Contains("PDL") Then
                        Dim mbomGlassLabel As String = "Glass"
                        ' Top and Bottom are tested first, so "Top Left" gives "Upper Glass".
                        ' "Center/Left" and "Center/Right" are tested before "Left" and "Right"
                        ' because those names also contain "Left" or "Right".
                        If ML.Name.Contains("Top") Then
                            mbomGlassLabel = "Upper Glass"
                        ElseIf ML.Name.Contains("Bottom") Then
                            mbomGlassLabel = "Lower Glass"
                        ElseIf ML.Name.Contains("Center/Left") Or ML.Name.Contains("Left_Center") Then
                            mbomGlassLabel = "Left Center Glass"
                            If IsDoorWindow Or IsMultiSlideDoor Then
                                ' Door panels are numbered from the left. Left is "Glass 1",
                                ' left-center or center is "Glass 2", and right-center is "Glass
                                ' 3".
                                mbomGlassLabel = "Glass 2"
                            End If
                        ElseIf ML.Name.Contains("Center/Right") Or ML.Name.Contains("Right_Center") Then
                            mbomGlassLabel = "Right Center Glass"
                            If IsDoorWindow Or IsMultiSlideDoor Then
                                mbomGlassLabel = "Glass 3"
                            End If
                        ElseIf ML.Name.Contains("Left") Then
                            mbomGlassLabel = "Left Glass"
                            If IsDoorWindow Or IsMultiSlideDoor Then
                                mbomGlassLabel = "Glass 1"
                            End If
                        ElseIf ML.Name.Contains("Right") Then
                            mbomGlassLabel = "Right Glass"
                            If IsDoorWindow Or IsMultiSlideDoor Then
                                ' The right panel takes the highest number. Example: four panels
                                ' wide gives "Glass 4".
                                mbomGlassLabel = "Glass " & NumofPanelsWide
                            End If
                        ElseIf ML.Name.Contains("Center") Then
                            mbomGlassLabel = "Center Glass"
                            If IsDoorWindow Or IsMultiSlideDoor Then
                                mbomGlassLabel = "Glass 2"
                            End If
                        Else
                            ' A "P1" prefix also matches two-digit names such as "P12 Grille",
                            ' which the length checks below handle.
                            If ML.Name.StartsWith("P1") Or ML.Name.StartsWith("P2") Or ML.Name.StartsWith("P3") Or ML.Name.StartsWith("P4") Or ML.Name.StartsWith("P5") Or ML.Name.StartsWith("P6") Or ML.Name.StartsWith("P7") Or ML.Name.StartsWith("P8") Or ML.Name.StartsWith("P9") Then
                                Dim mbomGHLabel As String = ""
                                ' "P3 Grille" has a space at index 2 and yields "P3". "P12 Grille"
                                ' has a space at index 3 and yields "P12". A name with neither,
                                ' such as "P123 Grille", yields an empty string and keeps the
                                ' label "Glass".
                                If ML.Name.Length > 2 AndAlso ML.Name.Substring(2, 1) = " " Then
                                    mbomGHLabel = ML.Name.Substring(0, 2)
                                ElseIf ML.Name.Length > 3 AndAlso ML.Name.Substring(3, 1) = " " Then
                                    mbomGHLabel = ML.Name.Substring(0, 3)
                                End If
                                If mbomGHLabel.Length >= 2 And mbomGHLabel.Contains("P") Then
                                    ' Every "P" is removed and the rest must be numeric. Example:
                                    ' "P12" becomes "12", giving the label "Glass 12".
                                    mbomGHLabel = mbomGHLabel.Replace("P", "")
                                    If IsNumeric(mbomGHLabel) Then
                                        mbomGlassLabel = mbomGlassLabel & " " & mbomGHLabel
                                    End If
                                End If
                            End If
                        End If

                        Dim mbomGlassLabelInstruction As New MultilevelBomInstruction("Glass Label", mbomGlassLabel)
                        ML.Instructions.Add(mbomGlassLabelInstruction)
                        Dim GlassLocationInstruction As New MultilevelBomInstruction("Glass Location", GetModifiedGlassName(Common, mbomGlassLabelInstruction.Value))
                        ML.Instructions.Add(GlassLocationInstruction)

                    ElseIf ML.Name.Contains("Astragal") Then
                        ' Astragals get a label only on folding or multi-slide units.
                        If CC_IsFoldingDoorOrWindow(Common.Windows(i)) Or IsMultiSlide Then
                            Dim LeftPanels As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Number of Left Panels", True, "")
                            Dim RightPanels As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Number of Right Panels", True, "")
                            If IsMultiSlide = True Then
                                ' On multi-slide units the custom values replace the question
                                ' answers for the left and right panel counts.
                                LeftPanels = CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", Common, Common.Windows(i))
                                RightPanels = CustomValue("ReturnMultiSlideDoor_NumberOfRightPanels", Common, Common.Windows(i))
                            End If
                            Dim UnitPrimaryPanel As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Primary Panel", True, "")
                            ' Both counts must be numeric and greater than zero; otherwise the
                            ' astragal gets no label.
                            If IsNumeric(LeftPanels) And IsNumeric(RightPanels) Then
                                If CInt(LeftPanels) > 0 And CInt(RightPanels) > 0 Then
                                    Dim NumOfPrimaryPanel As Integer
                                    ' The primary panel number starts at the left panel count and
                                    ' is raised by one in the cases below.
                                    NumOfPrimaryPanel = LeftPanels
                                    ' Example: 2 left and 2 right panels with a primary panel
                                    ' containing "Left" gives 3, so the label is "Glass 3". With a
                                    ' blank primary panel, 3 left gives 4 and 2 left stays 2. Any
                                    ' other non-blank answer keeps the left count.
                                    If UnitPrimaryPanel.Contains("Left") Then
                                        NumOfPrimaryPanel = NumOfPrimaryPanel + 1
                                    ElseIf UnitPrimaryPanel = "" Then
                                        Select Case CInt(LeftPanels)
                                            Case 1, 3, 5, 7 : NumOfPrimaryPanel = NumOfPrimaryPanel + 1
                                        End Select
                                    End If
                                    Dim PanelNumber As String = "Glass " & NumOfPrimaryPanel
                                    ' The label is added only if a sibling named "Panel N" exists
                                    ' in the same group, and no Glass Location is added for the
                                    ' astragal.
                                    For Each subMiltilvl As MultilevelBom In Common.Windows(i).MultiLevelBOM(q)
                                        If subMiltilvl.Name = "Panel " & NumOfPrimaryPanel Then
                                            Dim GlassLabelInstruction As New MultilevelBomInstruction("Glass Label", PanelNumber)
                                            ML.Instructions.Add(GlassLabelInstruction)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    ElseIf ML.Name.Contains("Panel") Then
                        ' Copies the Glass Location and, if present, the Glass Label from the
                        ' first sibling whose location value equals this node's name. A sibling
                        ' gets these only when an earlier branch has already processed it.
                        For Each subMiltilvl As MultilevelBom In ParentBom
                            If subMiltilvl.Instructions("Glass Location") IsNot Nothing Then
                                If subMiltilvl.Instructions("Glass Location").Value = ML.Name Then
                                    Dim GlassLocationInstruction As MultilevelBomInstruction = subMiltilvl.Instructions("Glass Location")
                                    ML.Instructions.Add(GlassLocationInstruction)
                                    If subMiltilvl.Instructions("Glass Label") IsNot Nothing Then
                                        Dim GlassLabelInstruction As MultilevelBomInstruction = subMiltilvl.Instructions("Glass Label")
                                        ML.Instructions.Add(GlassLabelInstruction)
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


End Class

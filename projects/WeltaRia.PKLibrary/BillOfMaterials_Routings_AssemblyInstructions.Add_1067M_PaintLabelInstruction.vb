' Adds exterior paint-shop instructions to bill-of-materials nodes: a "1067M - Paint Label", a
' "Paint Shop-Color", a "Paint Shop-Deliver To" and, when unit paint notes exist, a "Paint
' Shop-Notes" entry. Answers are read once from the first window's "Species-Finish-Color" and
' "Unit" screens and reused. When the general exterior coating color is empty, each branch falls
' back to a per-window, component-specific color question. A first pass runs only when exterior
' coating is "Yes" or CC_IsScreenCoatedInManawa is true; it walks every window's multilevel BOM
' and labels sash, frame, screen and exterior bar assemblies, their nested bar items and
' external-vendor units. A second pass walks the order-level Common.MultiLevelBOM for casing, mull
' and bow/bay accessory nodes and stock jamb parts. Unit_PaintNotesInstruction is captured in the
' first pass and still gates the notes entries in the second, so the two passes must stay in this
' order.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

    'Jira 1067M - Paint Label
    Private Sub Add_1067M_PaintLabelInstruction(ByVal Common As VSACommon)

        ' Common.Windows(0) is read without a check, so the method needs at least one window.
        ' These first-window answers are reused for every window below, while fallback colors are
        ' read from Common.Windows(i).
        Dim ExteriorCoating As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating",
                                                                       True, "")
        ' When this is empty, each branch below asks a component-specific question instead. For
        ' example, a sash reads "Exterior Coating Sash Color" and a frame reads "Exterior Coating
        ' Frame Color".
        Dim Indexing_ExteriorCoatattingColor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color",
                                                                       True, "")
        ' Used only in the second pass, where it is tested by substring ("Stained", "Clear Coat")
        ' rather than by exact value.
        Dim Indexing_ExtensionJambFinish As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish",
                                                                       True, "")
        ' Tested by substring for "Stained" or "Primed" in the bow/bay checks, and appended after
        ' a slash to the bow/bay color when the parts are stock.
        Dim Indexing_ExtJamb_HeadSeatBoardFinish As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head And/Or Seat Board Finish",
                                                            True, "")
        ' Compared below against the exact strings "Complete Unit", "Glass Only" and "Screen
        ' Only".
        Dim UnitType As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type",
                                                            True, "")
        ' The screen branch depends on this flag alone, not on ExteriorCoating.
        Dim IsManawaCoated As Boolean = CC_IsScreenCoatedInManawa(Common.Windows(0))
        ' Stays "" unless the first pass finds a unit paint-notes instruction, and it is only
        ' tested for being non-empty. The notes entries always carry the fixed value "Notes", not
        ' this text. If the first pass does not run, the second pass adds no notes entries either.
        Dim Unit_PaintNotesInstruction As String = ""
        ' Appended to any color whose value is exactly "Custom". For example, "Custom" with
        ' CustomColor "Sage" becomes "Custom-Sage", and an empty CustomColor gives "Custom-".
        Dim CustomColor As String = ""

        Const QuestionScreen As String = "Species-Finish-Color"
        Const QuestionName As String = "Custom Exterior Coating Color"
        ' Both the group and the question are checked for Nothing before CurrentStringValue is
        ' read, so an order without this question leaves CustomColor empty instead of failing.
        If Common.Windows(0).QuestionGroups(QuestionScreen) IsNot Nothing Then
            If Common.Windows(0).QuestionGroups(QuestionScreen).Questions(QuestionName) IsNot Nothing Then
                CustomColor = Common.Windows(0).QuestionGroups(QuestionScreen).Questions(QuestionName).CurrentStringValue
            End If
        End If

        ' The pass runs when either flag holds, but the sash, frame, bar, nested-bar and unit
        ' checks inside also require ExteriorCoating "Yes". When only CC_IsScreenCoatedInManawa is
        ' true, only the screen branch can add instructions.
        If (ExteriorCoating = "Yes") Or IsManawaCoated Then
            'E-3102 
            Dim DeliverTo As String = ""
            ' DeliverTo is declared outside both loops and never reset. A top-level BOM without a
            ' "Product Sequence" instruction therefore inherits the value found on an earlier one,
            ' even from a previous window, and the value stays "" until one is found.
            For i As Integer = 0 To Common.Windows.Count - 1 Step 1
                For x As Integer = 0 To Common.Windows(i).MultiLevelBOM.Count - 1 Step 1

                    'Cycling through this to find the deliver-to tag
                    If Common.Windows(i).MultiLevelBOM(x).Instructions("Product Sequence") IsNot Nothing Then
                        ' This value becomes the deliver-to of sash, frame and external-vendor
                        ' unit nodes; screens, bars and accessories use fixed targets instead.
                        DeliverTo = Common.Windows(i).MultiLevelBOM(x).Instructions("Product Sequence").Value
                    End If
                    If Common.Windows(i).MultiLevelBOM(x).Instructions("Paint Notes (Applied To Each Selected Unit)") IsNot Nothing Then
                        ' As with DeliverTo, the last value found wins and carries over to later
                        ' BOMs and windows.
                        Unit_PaintNotesInstruction = Common.Windows(i).MultiLevelBOM(x).Instructions("Paint Notes (Applied To Each Selected Unit)").Value
                    End If

                    ' One instance is created per top-level BOM, and that same object is added to
                    ' the instruction collection of every node it labels under this BOM, so all of
                    ' those nodes share it.
                    Dim AssemblyPaintLabelInstruction = New MultilevelBomInstruction("Paint Shop-Notes", "Notes")

                    ' Walks the direct children of the top-level BOM. Each child gets fresh label
                    ' and deliver-to instructions, so values set for one child never leak to the
                    ' next.
                    For Each mlbBOM As MultilevelBom In Common.Windows(i).MultiLevelBOM(x)

                        'Bug 721- Assembly Label needs to come from the Assembly Description
                        Dim AssemblyInstructionInstructionText As MultilevelBomInstruction = New MultilevelBomInstruction("1067M - Paint Label", "")
                        ' Its value is filled in by whichever branch matches before it is added.
                        ' The nested-bar loop below only borrows its Name.
                        Dim DeliverToInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Deliver To", "")

                        ' Read from window i rather than the first window, and read again for each
                        ' child node.
                        Dim GlassGlazingBead As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Glass", "Glazing Bead", True, "")

                        ' This description becomes the label text only in the screen branch; the
                        ' other branches add labels with fixed values through
                        ' AddNewAssemblyInstruction.
                        If (mlbBOM.Instructions("Assembly Description") IsNot Nothing) Then
                            AssemblyInstructionInstructionText.Value = mlbBOM.Instructions("Assembly Description").Value
                        End If

                        'CASE NUM 1102 
                        Dim HasGlassGlazingBead As Boolean = False
                        ' The glazing-bead gate needs four things: a node named exactly "Frame" or
                        ' containing "Sash", a complete unit or an included glazing bead, a series
                        ' other than "Windquest Series", and exterior coating "Yes". A node named
                        ' "Door Frame" never sets the flag, even though Contains lets it into the
                        ' frame branch below.
                        If ((mlbBOM.Name = "Frame" Or mlbBOM.Name.Contains("Sash")) And (UnitType = "Complete Unit" Or GlassGlazingBead = "Included") And (Common.Windows(i).SeriesName <> "Windquest Series") And ExteriorCoating = "Yes") Then
                            ' The flag is set only when a part's description contains "Glazing
                            ' Bead", and the scan stops at the first match.
                            For Each BOMPart As MultilevelBomPart In mlbBOM.Parts
                                If BOMPart.Description.Contains("Glazing Bead") Then
                                    HasGlassGlazingBead = True
                                    Exit For
                                End If
                            Next
                        End If

                        ' Sash is tested before Frame, so a name containing both words is handled
                        ' here only. The branches are exclusive, so each child gets at most one of
                        ' the sash, frame, screen or bar instruction sets.
                        If (mlbBOM.Name.Contains("Sash") And ExteriorCoating = "Yes") Then
                            Dim ExteriorCoattingColor_Sash As String = Indexing_ExteriorCoatattingColor
                            ' For example, a general color of "" and a sash color of "Black" gives
                            ' "Black". If both are empty, the color instruction below is still
                            ' added with an empty value, but the glazing-bead check fails.
                            If (ExteriorCoattingColor_Sash = "") Then
                                ExteriorCoattingColor_Sash = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Exterior Coating Sash Color",
                                                                    True, "")
                            End If


                            ' Unlike the frame branch, an empty sash color here also skips the
                            ' glazing-bead label.
                            If (HasGlassGlazingBead = True And ExteriorCoattingColor_Sash <> "" And ExteriorCoattingColor_Sash <> "None") Then
                                'CB Check PBG
                                Dim CheckCBFlag As String = ""
                                ''First we have to manually add in the PBG - THEN we can check for it
                                If mlbBOM.Instructions("Paint Before Glass") IsNot Nothing Then
                                    CheckCBFlag = mlbBOM.Instructions("Paint Before Glass").Value
                                Else
                                    'CASE NO 1122
                                    AddPaintBeforeGlassInstruction(Common.Windows(i), mlbBOM)
                                    ' When the node had no "Paint Before Glass" instruction,
                                    ' AddPaintBeforeGlassInstruction is called and the value is
                                    ' read again. If the instruction is still missing, CheckCBFlag
                                    ' stays "" and only the "Glass Only" case below can add the
                                    ' label.
                                    If mlbBOM.Instructions("Paint Before Glass") IsNot Nothing Then
                                        CheckCBFlag = mlbBOM.Instructions("Paint Before Glass").Value
                                    End If
                                End If
                                ' The flag is compared as the exact string "True". For "Glass
                                ' Only" units the "Glazing Bead" label is added whatever that
                                ' value holds.
                                If CheckCBFlag = "True" Or UnitType = "Glass Only" Then
                                    AddNewAssemblyInstruction(mlbBOM, "1067M - Paint Label", "Glazing Bead")
                                End If
                            End If
                            ' A sash delivers to the "Product Sequence" value collected for this
                            ' or an earlier top-level BOM.
                            DeliverToInstruction.Value = DeliverTo
                            mlbBOM.Instructions.Add(DeliverToInstruction)
                            Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", ExteriorCoattingColor_Sash)
                            ' Only an exact "Custom" is suffixed; "Custom Blue" or "custom" are
                            ' left unchanged.
                            If (Color.Value = "Custom") Then
                                Color.Value &= "-" & CustomColor
                            End If
                            mlbBOM.Instructions.Add(Color)
                            ' Only the presence of unit paint notes matters here; the shared
                            ' "Notes" instruction from above is what gets attached.
                            If (Unit_PaintNotesInstruction <> "") Then
                                mlbBOM.Instructions.Add(AssemblyPaintLabelInstruction)
                            End If
                        ElseIf (mlbBOM.Name.Contains("Frame") And ExteriorCoating = "Yes") Then
                            'Case Num 1105 
                            'IF FRAME THEN 
                            Dim ExteriorCoatingColor_Frame As String = Indexing_ExteriorCoatattingColor
                            ' The frame falls back to "Exterior Coating Frame Color" of window i
                            ' when no general color was chosen.
                            If (ExteriorCoatingColor_Frame = "") Then
                                ExteriorCoatingColor_Frame = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Exterior Coating Frame Color",
                                                                    True, "")
                            End If


                            ' Only "None" blocks the label here, so an empty frame color still
                            ' lets the glazing-bead label through.
                            If (HasGlassGlazingBead = True And ExteriorCoatingColor_Frame <> "None") Then
                                'CB Check PBG
                                Dim CheckCBFlag As String = ""
                                ''First we have to manually add in the PBG - THEN we can check for it
                                If mlbBOM.Instructions("Paint Before Glass") IsNot Nothing Then
                                    CheckCBFlag = mlbBOM.Instructions("Paint Before Glass").Value
                                Else
                                    'CASE NO 1122
                                    AddPaintBeforeGlassInstruction(Common.Windows(i), mlbBOM)
                                    If mlbBOM.Instructions("Paint Before Glass") IsNot Nothing Then
                                        CheckCBFlag = mlbBOM.Instructions("Paint Before Glass").Value
                                    End If
                                End If
                                If CheckCBFlag = "True" Then
                                    ' AssemblyInstructionInstructionText.Name is "1067M - Paint
                                    ' Label", so this adds the same label name as the sash branch
                                    ' with the value "Glazing Bead". There is no "Glass Only"
                                    ' exception in this branch.
                                    AddNewAssemblyInstruction(mlbBOM, AssemblyInstructionInstructionText.Name, "Glazing Bead")
                                End If
                            End If

                            ' A "Bypass Handle" label is added only for sliding doors whose bypass
                            ' handle is "Yes" and whose handles are not shipped loose ("No").
                            If (CC_IsSlidingDoor(Common.Windows(i))) Then
                                Dim BypassHandle As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Hardware-Accessories",
                                                                                            "Bypass Handle", True, "")
                                Dim HandlesShippedLoose As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Hardware-Accessories",
                                                                                            "Handle(s) Shipped Loose", True, "")
                                If BypassHandle = "Yes" And HandlesShippedLoose = "No" Then
                                    AddNewAssemblyInstruction(mlbBOM, "1067M - Paint Label", "Bypass Handle")
                                End If
                            End If
                            DeliverToInstruction.Value = DeliverTo
                            mlbBOM.Instructions.Add(DeliverToInstruction)
                            Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", ExteriorCoatingColor_Frame)
                            If (Color.Value = "Custom") Then
                                Color.Value &= "-" & CustomColor
                            End If
                            mlbBOM.Instructions.Add(Color)
                            If (Unit_PaintNotesInstruction <> "") Then
                                mlbBOM.Instructions.Add(AssemblyPaintLabelInstruction)
                            End If
                        ElseIf (mlbBOM.Name.Contains("Screen") And IsManawaCoated) Then
                            ' The screen label's value is the node's "Assembly Description", or ""
                            ' when the node has none.
                            mlbBOM.Instructions.Add(AssemblyInstructionInstructionText)
                            'add color and deliver to as well
                            Dim ColorValue As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Screen Color", True, "")
                            Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", ColorValue)
                            mlbBOM.Instructions.Add(Color)
                            Dim ScreenApplied As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Hardware-Accessories", "Screen(s) Applied", False, "")
                            ' Either outcome sends the screen to "Screens".
                            If ScreenApplied.Contains("No") Or ScreenApplied = "Component Back-Order" Then
                                DeliverToInstruction.Value = "Screens"
                            Else
                                DeliverToInstruction.Value = "Screens"
                            End If

                            mlbBOM.Instructions.Add(DeliverToInstruction)
                            If (Unit_PaintNotesInstruction <> "") Then
                                mlbBOM.Instructions.Add(AssemblyPaintLabelInstruction)
                            End If

                            'Screen assemblies in manawa cases will not have the color collected as a part of window questions
                            If (UnitType = "Screen Only" And IsManawaCoated = True) Then
                                ' For screen-only orders, copies the screen color onto the
                                ' window's first BOM when it is named "Unit". The Is Nothing check
                                ' keeps later screen nodes from adding a second "Exterior Coating
                                ' Color" instruction.
                                If Common.Windows(i).MultiLevelBOM IsNot Nothing AndAlso
                               Common.Windows(i).MultiLevelBOM.Count > 0 Then
                                    If Common.Windows(i).MultiLevelBOM(0).Name = "Unit" Then
                                        If Common.Windows(i).MultiLevelBOM(0).Instructions("Exterior Coating Color") Is Nothing Then
                                            AddNewAssemblyInstruction(Common.Windows(i).MultiLevelBOM(0), "Exterior Coating Color", ColorValue)
                                        End If
                                    End If
                                End If
                            End If


                        ElseIf ((mlbBOM.Name.Contains("Exterior Grille Bars") Or mlbBOM.Name.Contains("Exterior PDL Bars")) And ExteriorCoating = "Yes") Then
                            ' Bars fall back to "Exterior Coating Divided Lite Bar Color". If the
                            ' result is empty or "None", the bar gets no instructions at all.
                            Dim ExteriorCoatingColor_PDL As String = Indexing_ExteriorCoatattingColor
                            If (ExteriorCoatingColor_PDL = "") Then
                                ExteriorCoatingColor_PDL = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color",
                                                                    True, "")
                            End If
                            If (ExteriorCoatingColor_PDL <> "" And ExteriorCoatingColor_PDL <> "None") Then
                                ' The label value is "PDL", or "PDL-LP" when the node's "Interior
                                ' Bar Profile" is "Low Profile".
                                Dim BarProfile As String = "PDL"
                                If mlbBOM.Instructions("Interior Bar Profile") IsNot Nothing Then
                                    If mlbBOM.Instructions("Interior Bar Profile").Value = "Low Profile" Then
                                        BarProfile &= "-LP"
                                    End If
                                End If
                                AddNewAssemblyInstruction(mlbBOM, "1067M - Paint Label", BarProfile)

                                ' Bars always deliver to "Specials", never to DeliverTo.
                                DeliverToInstruction.Value = "Specials"
                                mlbBOM.Instructions.Add(DeliverToInstruction)
                                Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", ExteriorCoatingColor_PDL)
                                If (Color.Value = "Custom") Then
                                    Color.Value &= "-" & CustomColor
                                End If
                                mlbBOM.Instructions.Add(Color)
                                If (Unit_PaintNotesInstruction <> "") Then
                                    mlbBOM.Instructions.Add(AssemblyPaintLabelInstruction)
                                End If
                            End If
                        End If

                        '''Mods to label the child parts
                        For Each ChildBomItem As MultilevelBom In mlbBOM
                            ' Runs for every direct child after its branch, whichever branch
                            ' matched, and labels grandchildren of the top-level BOM that are
                            ' exterior bars. It uses the same color fallback and profile rules as
                            ' the bar branch above.
                            If ((ChildBomItem.Name.Contains("Exterior Grille Bars") Or ChildBomItem.Name.Contains("Exterior PDL Bars")) And ExteriorCoating = "Yes") Then
                                Dim ExteriorCoatingColor_PDL As String = Indexing_ExteriorCoatattingColor
                                If (ExteriorCoatingColor_PDL = "") Then
                                    ExteriorCoatingColor_PDL = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color",
                                                                        True, "")
                                End If
                                If (ExteriorCoatingColor_PDL <> "" And ExteriorCoatingColor_PDL <> "None") Then
                                    Dim BarProfile As String = "PDL"
                                    If ChildBomItem.Instructions("Interior Bar Profile") IsNot Nothing Then
                                        If ChildBomItem.Instructions("Interior Bar Profile").Value = "Low Profile" Then
                                            BarProfile &= "-LP"
                                        End If
                                    End If
                                    AddNewAssemblyInstruction(ChildBomItem, "1067M - Paint Label", BarProfile)
                                    ' This deliver-to is created by name through
                                    ' AddNewAssemblyInstruction. DeliverToInstruction itself,
                                    ' which the parent node may already hold, is not added to the
                                    ' child.
                                    AddNewAssemblyInstruction(ChildBomItem, DeliverToInstruction.Name, "Specials")
                                    Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", ExteriorCoatingColor_PDL)
                                    If (Color.Value = "Custom") Then
                                        Color.Value &= "-" & CustomColor
                                    End If
                                    ChildBomItem.Instructions.Add(Color)
                                    If (Unit_PaintNotesInstruction <> "") Then
                                        ChildBomItem.Instructions.Add(AssemblyPaintLabelInstruction)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'add the deliver to instructions here
                    'deliver to instruction 0-unit if an external vendor unit  pks3_evdavik.  If external vendor, clean this up a little too
                    If Common.Windows(i).MultiLevelBOM(x).Name = "Unit" And ExteriorCoating = "Yes" Then
                        ' Checked only for a top-level BOM named "Unit" with exterior coating
                        ' "Yes", after all of its children have been processed.
                        Dim ExternalVendor As Boolean = CC_IsExternalVendorUnit(Common.Windows(i))
                        If ExternalVendor Then
                            Dim UnitPaintLabelInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1067M - Paint Label", "")
                            Dim UnitDeliverToInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Deliver To", "")
                            ' An external-vendor unit is labelled "Purchased Unit" and delivers to
                            ' the collected "Product Sequence" value.
                            AddNewAssemblyInstruction(Common.Windows(i).MultiLevelBOM(x), UnitPaintLabelInstruction.Name, "Purchased Unit")
                            UnitDeliverToInstruction.Value = DeliverTo
                            Common.Windows(i).MultiLevelBOM(x).Instructions.Add(UnitDeliverToInstruction)
                            Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", Indexing_ExteriorCoatattingColor)
                            ' For example, a general color of "" with a frame color of "Custom"
                            ' and CustomColor "Sage" ends as "Custom-Sage".
                            If (Indexing_ExteriorCoatattingColor = "") Then
                                Color.Value = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Exterior Coating Frame Color",
                                                                    True, "")
                            End If
                            If (Color.Value = "Custom") Then
                                Color.Value &= "-" & CustomColor
                            End If
                            Common.Windows(i).MultiLevelBOM(x).Instructions.Add(Color)
                            If (Unit_PaintNotesInstruction <> "") Then
                                Common.Windows(i).MultiLevelBOM(x).Instructions.Add(AssemblyPaintLabelInstruction)
                            End If

                        End If
                    End If
                Next
            Next
        End If

        'add in the wrapping BOM items deliver to 
        Dim ProductionLine_WrappingVinylBomInstructions As String = GetProductionLine_Wrapping_Vinyl(Common)
        ' The wrapping-line value is fetched once and later used as the deliver-to for factory
        ' mulls and applied jambs. This pass runs whether or not the first pass did, and walks
        ' order-level nodes using the first window and its ParentWrapping.
        For i As Integer = 0 To Common.MultiLevelBOM.Count - 1 Step 1

            ' New label, deliver-to and notes instances are made for each node, so in this pass
            ' nothing is shared between nodes.
            Dim AssemblyInstructionInstructionText As MultilevelBomInstruction = New MultilevelBomInstruction("1067M - Paint Label", "")
            Dim DeliverToInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Deliver To", "")
            Dim PaintLabelInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Notes", "Notes")

            'NOTES TO BE INSERT - REF
            If ExteriorCoating = "Yes" Then
                ' Casing color is resolved in three steps: the general color, then "Exterior
                ' Coating Casing/Accessories Color", then "Exterior Coating Frame Color". For
                ' example, "", "" and "White" gives "White".
                If Common.MultiLevelBOM(i).Name = "Exterior Casing/Accessories" Then
                    Dim exteriorcasingColor As String = Indexing_ExteriorCoatattingColor
                    If (exteriorcasingColor = "") Then
                        exteriorcasingColor = GetQuestionCurrentBackEndValue(Common.Windows(0), QuestionScreen, "Exterior Coating Casing/Accessories Color",
                                                                            True, "")
                    End If

                    If (exteriorcasingColor = "") Then
                        exteriorcasingColor = GetQuestionCurrentBackEndValue(Common.Windows(0), QuestionScreen, "Exterior Coating Frame Color",
                                                                            True, "")
                    End If

                    If (exteriorcasingColor <> "" And exteriorcasingColor <> "None") Then
                        ' The label value comes from the ParentWrapping's "Casing-Jambs-Trim"
                        ' screen, not from the first window.
                        Dim ProductionLine_PaintLabelInstruction As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories",
                                                                            True, "")
                        AssemblyInstructionInstructionText.Value = ProductionLine_PaintLabelInstruction
                        Common.MultiLevelBOM(i).Instructions.Add(AssemblyInstructionInstructionText)

                        Dim colorinstruct As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", exteriorcasingColor)
                        If (colorinstruct.Value = "Custom") Then
                            colorinstruct.Value &= "-" & CustomColor

                        End If
                        Common.MultiLevelBOM(i).Instructions.Add(colorinstruct)

                        Dim exteriorcasing As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories",
                                                                            True, "")

                        ' "No" or "Component Back-Order" sends the casing to "Shipping"; any other
                        ' answer, including "", sends it to "Accessories".
                        If exteriorcasing = "No" Or exteriorcasing = "Component Back-Order" Then
                            DeliverToInstruction.Value = "Shipping"
                        Else
                            DeliverToInstruction.Value = "Accessories"
                        End If
                        Common.MultiLevelBOM(i).Instructions.Add(DeliverToInstruction)

                        If (Unit_PaintNotesInstruction <> "") Then
                            Common.MultiLevelBOM(i).Instructions.Add(PaintLabelInstruction)
                        End If
                    End If
                ElseIf Common.MultiLevelBOM(i).Name = "Mull Components" Then
                    ' Mull color uses the general color first, then the first window's frame
                    ' color; empty or "None" adds nothing.
                    Dim MullColor As String = Indexing_ExteriorCoatattingColor
                    If (MullColor = "") Then
                        MullColor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color",
                                                                            True, "")
                    End If
                    If (MullColor <> "" And MullColor <> "None") Then
                        AssemblyInstructionInstructionText.Value = "Mull Components"
                        Common.MultiLevelBOM(i).Instructions.Add(AssemblyInstructionInstructionText)

                        Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", MullColor)
                        If (Indexing_ExteriorCoatattingColor = "") Then
                            Color.Value = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color",
                                                                            True, "")
                        End If


                        If (Color.Value = "Custom") Then
                            Color.Value &= "-" & CustomColor
                        End If
                        Common.MultiLevelBOM(i).Instructions.Add(Color)
                        Dim IsFieldMull As Boolean = False
                        'Adding in Delever to Logic here 
                        For Each mlbMull As MultilevelBom In Common.MultiLevelBOM(i)
                            ' IsFieldMull starts False and is never reset, so once any child has
                            ' "Mull Type" "FactoryMull", every later child keeps the wrapping
                            ' line. After the loop, the value is the wrapping line if any child
                            ' matched, otherwise "Shipping". With no children, the value stays "".
                            If mlbMull.Instructions("Mull Type") IsNot Nothing Then
                                If mlbMull.Instructions("Mull Type").Value = "FactoryMull" Then
                                    IsFieldMull = True
                                End If
                            End If
                            If IsFieldMull Then
                                DeliverToInstruction.Value = ProductionLine_WrappingVinylBomInstructions
                            Else
                                DeliverToInstruction.Value = "Shipping"
                            End If
                        Next


                        ' The deliver-to is added once, after the loop has settled its value.
                        Common.MultiLevelBOM(i).Instructions.Add(DeliverToInstruction)
                        If (Unit_PaintNotesInstruction <> "") Then
                            Common.MultiLevelBOM(i).Instructions.Add(PaintLabelInstruction)
                        End If

                    End If
                ElseIf Common.MultiLevelBOM(i).Name = "Bow/Bay Accessories" Then
                    ' For bow/bay, only "None" blocks the instructions, so an empty color still
                    ' adds them.
                    Dim bcackcolor As String = Indexing_ExteriorCoatattingColor
                    If (bcackcolor = "") Then
                        bcackcolor = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
                    End If
                    If (bcackcolor <> "None") Then
                        AssemblyInstructionInstructionText.Value = "Bow/Bay Accessories"
                        Common.MultiLevelBOM(i).Instructions.Add(AssemblyInstructionInstructionText)

                        Dim Color As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", bcackcolor)
                        If (Color.Value = "Custom") Then
                            Color.Value &= "-" & CustomColor
                        End If
                        ' The color gets a slash and the head/seat finish appended when that
                        ' finish is non-empty, one of the finish tests passes and
                        ' CheckIfStockParts is true. For example, "White" with "Stained Oak"
                        ' becomes "White/Stained Oak". The middle test reads the extension jamb
                        ' finish, but the appended text is always the head/seat finish.
                        If Indexing_ExtJamb_HeadSeatBoardFinish <> "" And (Indexing_ExtJamb_HeadSeatBoardFinish.Contains("Stained") Or Indexing_ExtensionJambFinish.Contains("Clear Coat") Or Indexing_ExtJamb_HeadSeatBoardFinish.Contains("Primed")) Then
                            If CheckIfStockParts(Common.MultiLevelBOM(i)) Then
                                Color.Value &= "/" & Indexing_ExtJamb_HeadSeatBoardFinish
                            End If
                        End If

                        Common.MultiLevelBOM(i).Instructions.Add(Color)
                        ' Bow/bay accessories always deliver to "Specials - Bow/Bay".
                        DeliverToInstruction.Value = "Specials - Bow/Bay"
                        Common.MultiLevelBOM(i).Instructions.Add(DeliverToInstruction)
                        If (Unit_PaintNotesInstruction <> "") Then
                            Common.MultiLevelBOM(i).Instructions.Add(PaintLabelInstruction)
                        End If

                    End If
                End If
            End If

            'NIS-1643 - Expand on scope to accommodate other hardware finishes 
            'Hidef-1475 -exterior casing, stationary.  Both interior and exterior casings have factory applied stock screens
            If Common.MultiLevelBOM(i).Name = "Interior Casing/Accessories" And (Indexing_ExtensionJambFinish.Contains("Stained") = True Or Indexing_ExtensionJambFinish.Contains("Clear Coat") = True) Then
                ' Interior casing is handled regardless of ExteriorCoating. It requires an
                ' extension jamb finish containing "Stained" or "Clear Coat", plus stock parts.
                If CheckIfStockParts(Common.MultiLevelBOM(i)) Then
                    AssemblyInstructionInstructionText.Value = "Extension Jambs"
                    Common.MultiLevelBOM(i).Instructions.Add(AssemblyInstructionInstructionText)
                    ' The jamb color falls back to the finish text itself. This color gets no
                    ' "Custom" suffix.
                    Dim jambcolor As String = GetQuestionCurrentBackEndValue(Common.Windows(0), QuestionScreen, "Extension Jamb Color", True, "")
                    If (jambcolor = "") Then
                        jambcolor = Indexing_ExtensionJambFinish
                    End If
                    ' "Yes" routes the jambs to the wrapping line; any other answer routes them to
                    ' "Shipping".
                    Dim capplied As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True, "")
                    If capplied = "Yes" Then
                        DeliverToInstruction.Value = ProductionLine_WrappingVinylBomInstructions
                    Else
                        DeliverToInstruction.Value = "Shipping"
                    End If
                    Common.MultiLevelBOM(i).Instructions.Add(DeliverToInstruction)
                    Dim Paint As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", jambcolor)


                    Common.MultiLevelBOM(i).Instructions.Add(Paint)

                    If (Unit_PaintNotesInstruction <> "") Then
                        Common.MultiLevelBOM(i).Instructions.Add(PaintLabelInstruction)
                    End If

                End If
            ElseIf (Common.MultiLevelBOM(i).Name = "Bow/Bay Accessories" And (Indexing_ExtJamb_HeadSeatBoardFinish.Contains("Stained") Or Indexing_ExtensionJambFinish.Contains("Clear Coat") Or Indexing_ExtJamb_HeadSeatBoardFinish.Contains("Primed")) AndAlso CheckIfStockParts(Common.MultiLevelBOM(i))) Then
                ' This test is separate from the exterior-coating block. A bow/bay node labelled
                ' there can be labelled again here, receiving a second color, and the same label
                ' and deliver-to objects are added to its collection a second time. Because of
                ' AndAlso, CheckIfStockParts runs only after the name and finish tests pass.
                AssemblyInstructionInstructionText.Value = "Bow/Bay Accessories"
                Common.MultiLevelBOM(i).Instructions.Add(AssemblyInstructionInstructionText)
                ' The head/seat color falls back to the finish text and gets no "Custom" suffix.
                Dim headCol As String = GetQuestionCurrentBackEndValue(Common.Windows(0), QuestionScreen, "Extension Jamb & Head And/Or Seat Board Color", True, "")
                If headCol = "" Then
                    headCol = Indexing_ExtJamb_HeadSeatBoardFinish
                End If
                Dim headofct As MultilevelBomInstruction = New MultilevelBomInstruction("Paint Shop-Color", headCol)
                Common.MultiLevelBOM(i).Instructions.Add(headofct)
                DeliverToInstruction.Value = "Specials - Bow/Bay"
                Common.MultiLevelBOM(i).Instructions.Add(DeliverToInstruction)
                If (Unit_PaintNotesInstruction <> "") Then
                    Common.MultiLevelBOM(i).Instructions.Add(PaintLabelInstruction)
                End If

            End If
        Next
    End Sub

End Class

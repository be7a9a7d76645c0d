' Builds a comma-separated work order description, and where possible an overall size, for one
' order line and stores both as instructions on its root bill-of-materials node. It needs a node
' named "Unit" in the windows of the line or of its original line, then normalizes the root node's
' "Work Order Type". A Select Case on that type picks which instructions, questions and child
' nodes supply the text. A shared tail adds order references, trims the final separator and adds
' prefixes. The method then calls itself for each additional line, passing the current line as the
' original.
#If DEBUG Then
Imports System.Reflection
#End If
Imports TormeVex
Imports TormeVex.GeneralMath
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex.CommonMath
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Works entirely through side effects: it adds instructions to the root node of Common and
    ''' returns nothing. Common is the line being described. OriginalCommon is the line it came
    ''' from; it supplies window questions, visual indicators and fallback searches. Many branches
    ''' read OriginalCommon.Windows(0) directly and cast it to WeltaRia.Window, so they expect the
    ''' original line to have at least one window of that type.
    ''' </summary>
    Private Sub WorkOrderDescriptions(ByVal Common As WeltaRia.VSACommon, ByVal OriginalCommon As VSACommon)

        'These assembly instuctions affect the windows and their parts.
        Dim bSliding As Boolean

        ' Built up as a chain of "value, " segments, so each branch can append without checking
        ' what came before. The trailing separator is removed once, just before the text is
        ' stored.
        Dim WorkOrderDescription As String

        ' Becomes True when any window of the line is an exterior door, sliding door or folding
        ' door, or when any original window is lift-and-slide. It only chooses between the Door
        ' and Window wording for mulled units.
        Dim bPrimaryJamb As Boolean
        ' Root node of Common's bill of materials. Nearly every value the branches read comes from
        ' it, its children or its grandchildren, and both results are written back onto it.
        Dim tempMultilevelBom As TormeVex.MultilevelBom
        ' Used only as an existence check. Nothing reads it after the search, but when no "Unit"
        ' node is found the method returns before doing any other work.
        Dim masterTempMultilevelBom As TormeVex.MultilevelBom = Nothing
        ' Size text that is stored as the "Overall Size" instruction. Each branch fills it in its
        ' own format. When a branch finds no size it stays empty, and then no instruction is
        ' written.
        Dim OverallSize As String = ""
        ' Normalized work order type that drives the Select Case. It starts as the raw instruction
        ' value and may be shortened or replaced before a branch is chosen.
        Dim WorkOrderTypeFromDimensionSheet As String = ""
        ' Looks for a usable "Unit" node. It is either the first node of a window's bill of
        ' materials or one of that node's direct children.
        For Each tempWindow As WeltaRia.AWindow In Common.Windows
            If tempWindow.MultiLevelBOM.Count > 0 Then
                ' An instruction lookup that returns Nothing means the instruction is absent. A
                ' first node that carries a RemoveAssembly instruction is therefore not accepted
                ' here, and its children are searched instead.
                If tempWindow.MultiLevelBOM(0).Name = "Unit" AndAlso tempWindow.MultiLevelBOM(0).Instructions("RemoveAssembly") Is Nothing Then
                    masterTempMultilevelBom = tempWindow.MultiLevelBOM(0)
                    Exit For
                Else
                    ' This inner loop has no Exit For, so when several children are named "Unit"
                    ' the last one is kept. The check after the If then ends the window loop.
                    For Each TempTempMultilevelBom As TormeVex.MultilevelBom In tempWindow.MultiLevelBOM(0)
                        If TempTempMultilevelBom.Name = "Unit" Then masterTempMultilevelBom = TempTempMultilevelBom
                    Next
                End If
            End If
            ' Stops at the first window that produced a match. Windows without any
            ' bill-of-materials nodes are skipped.
            If Not (masterTempMultilevelBom Is Nothing) Then Exit For
        Next

        ' Fallback search over the original line's windows. It runs when the current line's
        ' windows hold no Unit node, for example when the line only carries parts.
        If masterTempMultilevelBom Is Nothing Then
            For Each tempWindow As WeltaRia.AWindow In OriginalCommon.Windows
                If tempWindow.MultiLevelBOM.Count > 0 Then
                    ' Unlike the first search, this test ignores RemoveAssembly, so a removed Unit
                    ' node in the original line still satisfies the check.
                    If tempWindow.MultiLevelBOM(0).Name = "Unit" Then
                        masterTempMultilevelBom = tempWindow.MultiLevelBOM(0)
                        Exit For
                    Else
                        ' As above, the children loop keeps the last child named "Unit", and the
                        ' test after the If ends the window loop.
                        For Each TempTempMultilevelBom As TormeVex.MultilevelBom In tempWindow.MultiLevelBOM(0)
                            If TempTempMultilevelBom.Name = "Unit" Then masterTempMultilevelBom = TempTempMultilevelBom
                        Next
                    End If
                End If
                If Not (masterTempMultilevelBom Is Nothing) Then Exit For
            Next

        End If
        ' Returning here also skips the recursion into additional lines at the end of the method.
        ' A line without any Unit node therefore leaves its additional lines undescribed.
        If masterTempMultilevelBom Is Nothing Then Exit Sub

        ' Cleared so every path that reaches the shared tail starts from empty text. Each branch
        ' then either appends to it or replaces it.
        WorkOrderDescription = ""

        '*******************************************************************************************************************
        'Begin Work Order Description Concatonation
        '*******************************************************************************************************************

        bPrimaryJamb = False
        bSliding = False

        'Assign values to TempMultiLevelBom

        tempMultilevelBom = Nothing
        ' When Common has no bill-of-materials nodes, tempMultilevelBom stays Nothing and the test
        ' below fails. No description is then written for this line, and only the recursion at the
        ' end runs.
        If Common.MultiLevelBOM.Count > 0 Then
            tempMultilevelBom = Common.MultiLevelBOM.Item(0)
        End If

        ' This test reads: the name is "Parent Window Assembly Instructions" or "Common
        ' Instructions", and a "Work Order Type" instruction exists. The presence test guards
        ' both names, since the next statement reads .Value for either name. When the whole test
        ' fails, no description is
        ' written for this line, but its additional lines are still processed after the End If.
        If Not tempMultilevelBom Is Nothing AndAlso ((tempMultilevelBom.Name = "Parent Window Assembly Instructions" Or tempMultilevelBom.Name = "Common Instructions") _
                            AndAlso Not tempMultilevelBom.Instructions("Work Order Type") Is Nothing) Then

            Dim sWorkOrderType As String = tempMultilevelBom.Instructions("Work Order Type").Value

            ' The raw value is kept as the default type, so any type not reshaped below reaches
            ' the Select Case exactly as the dimension sheet wrote it.
            WorkOrderTypeFromDimensionSheet = sWorkOrderType

            ' Field mull types can carry extra text after a fixed prefix, so they are cut back to
            ' the prefix the Select Case lists. For example, a value that starts with "Field Mull
            ' Steel" and has more words after it becomes exactly "Field Mull Steel". The
            ' Wood/Metal prefix is tested first.
            If sWorkOrderType.StartsWith("Field Mull Wood/Metal") Then
                WorkOrderTypeFromDimensionSheet = "Field Mull Wood/Metal"
            ElseIf sWorkOrderType.StartsWith("Field Mull Steel") Then
                WorkOrderTypeFromDimensionSheet = "Field Mull Steel"
            End If

            ' Stand-alone glass and screen component parts override whatever the instruction said.
            ' The shorter value is also written back to the root node as its "Work Order Type".
            ' The cast requires the first original window to be a WeltaRia.Window.
            If CC_IsStandAloneComponentPartsGlass(CType(OriginalCommon.Windows(0), WeltaRia.Window)) = True Then
                WorkOrderTypeFromDimensionSheet = "Component Parts Glass Only"
                AddNewAssembyInstruction(tempMultilevelBom, "Work Order Type", "Glass Only")
            ElseIf CC_IsStandAloneComponentPartsScreen(CType(OriginalCommon.Windows(0), WeltaRia.Window)) = True Then
                WorkOrderTypeFromDimensionSheet = "Component Parts Screen Only"
                AddNewAssembyInstruction(tempMultilevelBom, "Work Order Type", "Screen Only")
            End If

            ' The default text begins with the type. Several branches replace it instead of
            ' appending, for example mulled units, glass or grille with a panel label, the mull
            ' kits and the hardware types.
            WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
            ' Lift-and-slide is checked across all original windows and never resets. One matching
            ' window sets it for every branch that reads it: the primary jamb flag and the panel
            ' label fallback.
            Dim bLiftandSlide As Boolean = False
            For Each tempWindow As WeltaRia.AWindow In OriginalCommon.Windows
                If CC_IsLiftandSlide(tempWindow) Then bLiftandSlide = True
            Next

            ' Each Case reads its own set of instructions. A type that no Case lists falls to Case
            ' Else, which either lists parts by inventory method or handles the special component
            ' part kit kinds.
            Select Case WorkOrderTypeFromDimensionSheet
                ' Complete units and the two stock display types share this branch. The stock
                ' types add a display part number. Corner sections, recognised from the windowset
                ' name, skip the box size and frame assembly segments.
                Case "Complete Unit", "Stock Tabletop", "Stock Corner Section"
                    Dim CurType As String = ""
                    Dim StockDisplayPartNumber As String = ""
                    Dim bDoor As Boolean = False
                    Dim bFoldingDoor As Boolean = False

                    Dim isOneWide As Boolean = False
                    Dim bSingleHungPresent As Boolean

                    ' The loop variable is typed WeltaRia.Window, so each element of
                    ' Common.Windows is converted to that type as it is visited.
                    For Each win As WeltaRia.Window In Common.Windows
                        ' The stock display part number is read only from a visible question on
                        ' the window's wrapping. When several windows have one, the last one read
                        ' wins.
                        If WorkOrderTypeFromDimensionSheet = "Stock Tabletop" Or WorkOrderTypeFromDimensionSheet = "Stock Corner Section" Then
                            If Not win.ParentWrapping Is Nothing Then
                                If Not win.ParentWrapping.QuestionGroups("Casing-Jambs-Trim") Is Nothing AndAlso _
                                    Not win.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number") Is Nothing AndAlso _
                                    win.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").Visible Then
                                    StockDisplayPartNumber = win.ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Stock Display Part Number").CurrentStringValue.ToString
                                End If
                            End If
                        End If

                        ' These four flags are overwritten on each pass, so after the loop they
                        ' describe only the last window. bPrimaryJamb and bSingleHungPresent, by
                        ' contrast, stay True once set.
                        bFoldingDoor = CC_IsFoldingDoor(win)
                        bDoor = CC_IsExteriorDoor(win)
                        bSliding = CC_IsSlidingDoor(win)

                        isOneWide = CC_IsOneWide(win)
                        If bDoor = True Or bSliding = True Or bFoldingDoor = True Or bLiftandSlide Then bPrimaryJamb = True
                        ' CurType holds the windowset name while all windows share it, and it
                        ' becomes "Mull" as soon as two names differ. Windowsets "A", "A" give
                        ' "A". Windowsets "A", "B", "A" give "Mull", and each later window is then
                        ' compared against "Mull".
                        If CurType = "" Then
                            CurType = win.ParentWindowset.Name
                        ElseIf CurType <> win.ParentWindowset.Name Then
                            CurType = "Mull"
                        End If
                        If CC_IsSingleHung(win) Then bSingleHungPresent = True
                    Next win

                    ' Mixed windowsets replace the whole description and drop the type prefix.
                    ' Series "S" with a door gives "S Door with Mull, ". A single windowset gives
                    ' its name followed by ", ".
                    If CurType = "Mull" Then
                        If bPrimaryJamb Then
                            WorkOrderDescription = Common.Windows(0).SeriesName & " Door with Mull, "
                        Else
                            WorkOrderDescription = Common.Windows(0).SeriesName & " Window with Mull, "
                        End If
                    Else
                        WorkOrderDescription = CurType & ", "
                    End If

                    ' Appended for both stock types even when no visible question supplied a
                    ' number. In that case the label is followed directly by the separator.
                    If WorkOrderTypeFromDimensionSheet = "Stock Tabletop" Or WorkOrderTypeFromDimensionSheet = "Stock Corner Section" Then
                        WorkOrderDescription &= "Stock Display Part Number: " & StockDisplayPartNumber & ", "
                    End If

                    ' Corner sections are recognised from the windowset name text, not from the
                    ' work order type. A Complete Unit whose windowset name contains the phrase
                    ' also takes the corner path.
                    Dim bCornerSection = False
                    If Not CurType.Contains("Corner Section") Then

                        ' Display Unit is read from the first window's wrapping. An answer of "No"
                        ' or an empty answer adds nothing.
                        Dim UnitType As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                             "Casing-Jambs-Trim", "Display Unit", True, "")

                        If UnitType <> "No" And UnitType <> "" Then
                            WorkOrderDescription &= UnitType & ", "
                        End If
                    ElseIf CurType.Contains("Corner Section") Then
                        bCornerSection = True
                    End If

                    ' Non-corner units get the frame assembly wording and the box size. Corner
                    ' sections skip both.
                    If bCornerSection = False Then
                        Dim FrameAssemblyInstructions As String
                        Dim ShipSashLoose As String
                        FrameAssemblyInstructions = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Frame Assembly"))
                        ShipSashLoose = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Ship Sash Loose"))
                        ' When a Frame Assembly instruction exists it decides the wording, and
                        ' Ship Sash Loose is ignored. The single-hung top sash note applies only
                        ' when that instruction is empty.
                        If FrameAssemblyInstructions.Length > 0 Then
                            ' A value that no Case lists, such as "Frame Knocked Down", passes
                            ' through unchanged and still gets the separator added after the
                            ' Select.
                            Select Case FrameAssemblyInstructions
                                Case "Frame Knocked Down"
                                Case "Frame Setup"
                                    ' AndAlso binds tighter than OrElse, so this reads: (first
                                    ' series, or second series and sliding) and one wide. Under
                                    ' those conditions the plain "Frame Setup" wording is kept;
                                    ' otherwise " No Panels Installed" is added. isOneWide and
                                    ' bSliding hold the last window's values from the loop.
                                    If (Common.Windows(0).SeriesName = "Forgent Series" OrElse Common.Windows(0).SeriesName = "Teutonic Series" AndAlso bSliding) AndAlso isOneWide = True Then
                                        FrameAssemblyInstructions = "Frame Setup"
                                    Else
                                        FrameAssemblyInstructions = FrameAssemblyInstructions & " No Panels Installed"
                                    End If
                                Case "Frame Setup and Stationary Panel(s) Installed"
                                    ' The label list is rebuilt from the root node's direct
                                    ' children. Each child whose name starts with Panel or
                                    ' contains Sash, and which has no RemoveAssembly instruction,
                                    ' adds its Panel Label when that label is not empty.
                                    FrameAssemblyInstructions = " Frame Setup with "
                                    Dim sPanelLabels As String = ""
                                    For Each tempTempMultilevelBom As MultilevelBom In CType(tempMultilevelBom, MultilevelBom)
                                        Dim tempPanelLabel As String
                                        ' Or and And do not short-circuit here, so both name tests
                                        ' and the RemoveAssembly lookup run for every child.
                                        If (tempTempMultilevelBom.Name.StartsWith("Panel") Or tempTempMultilevelBom.Name.Contains("Sash")) And tempTempMultilevelBom.Instructions("RemoveAssembly") Is Nothing Then
                                            tempPanelLabel = GetInstructionValues(tempTempMultilevelBom.Instructions("Panel Label"))
                                            If tempPanelLabel.Length > 0 Then
                                                sPanelLabels = sPanelLabels & tempPanelLabel & ", "
                                            End If
                                        End If
                                    Next
                                    ' Turns the label list into a phrase. "P1, P2, " becomes "P1,
                                    ' P2 Installed, ", which gives " Frame Setup with P1, P2
                                    ' Installed, ".
                                    If sPanelLabels.EndsWith(", ") Then
                                        sPanelLabels = sPanelLabels.Remove(sPanelLabels.Length - 2, 2)
                                        sPanelLabels &= " Installed, "
                                    End If
                                    FrameAssemblyInstructions &= sPanelLabels
                            End Select

                            ' Makes each frame assembly variant end with exactly one separator
                            ' before it joins the description.
                            If Not FrameAssemblyInstructions.EndsWith(", ") Then FrameAssemblyInstructions &= ", "
                            WorkOrderDescription &= FrameAssemblyInstructions
                        Else
                            If ShipSashLoose = "Yes" Then
                                ' bSingleHungPresent never resets across windows, so one
                                ' single-hung window in a multi-window unit is enough for this
                                ' note.
                                If bSingleHungPresent = True Then
                                    WorkOrderDescription &= "with Top Sash Installed, "
                                End If
                            End If
                        End If

                        Dim ReferenceHeight As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Overall Common Reference Width (Fractional Inches)"))
                        Dim ReferenceWidth As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Overall Common Reference Height (Fractional Inches)"))

                        ' The box size is written as the two overall common reference instructions
                        ' joined by " X ". The same pair, without the separator, seeds OverallSize
                        ' so that the jamb depth can be added to it.
                        WorkOrderDescription &= "Overall Box Size: " & ReferenceHeight & " X " & ReferenceWidth & ", "

                        OverallSize = ReferenceHeight & " X " & ReferenceWidth

                    End If

                    ' Jamb depth prefers the root node instruction and falls back to the Jamb
                    ' Depth question on the first window's wrapping. Corner sections need it too,
                    ' because the vinyl jamb wording uses it.
                    Dim JambDepth As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Overall Jamb Depth (Fractional Inches)"))
                    If JambDepth = "" Then
                        JambDepth = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                            "Casing-Jambs-Trim", "Jamb Depth", True, "")
                    End If

                    Dim JambsApplied As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                        "Casing-Jambs-Trim", "Jambs Applied", True, "")
                    ' Only an answer of exactly "Yes" adds the jamb size and extends OverallSize
                    ' to three parts. For example, "36 X 48" becomes "36 X 48 X 4 9/16".
                    If JambsApplied = "Yes" Then
                        WorkOrderDescription &= "Jamb Size: " & JambDepth & ", "
                        OverallSize = OverallSize & " X " & JambDepth
                    End If

                    ' Corner sections never set a box size, so the jamb step can leave OverallSize
                    ' as " X " plus the depth. Clearing it means no Overall Size instruction is
                    ' written for them.
                    If bCornerSection = True Then
                        OverallSize = ""
                    End If

                    If tempMultilevelBom Is Nothing Then Exit Select

                    ' Ordinary units take their colors from the root node's display color
                    ' instructions.
                    Dim ExteriorFrameColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Exterior_Frame"))
                    Dim InteriorFrameColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Interior_Frame"))

                    ' Corner sections ask the species-finish lookup on the first original window
                    ' instead. When the sash exterior is not empty and differs from the frame,
                    ' both are shown, for example "Bronze Frame: White Sash" followed by "
                    ' Exterior, ".
                    If bCornerSection = True Then
                        ExteriorFrameColor = GetSpeciesFinishColorDescription(CType(OriginalCommon.Windows(0), WeltaRia.Window), "Frame", "Exterior", True).DW_ColorFinish
                        InteriorFrameColor = GetSpeciesFinishColorDescription(CType(OriginalCommon.Windows(0), WeltaRia.Window), "Frame", "Interior", True).DW_ColorFinish
                        Dim ExteriorSashColor = GetSpeciesFinishColorDescription(CType(OriginalCommon.Windows(0), WeltaRia.Window), "Sash", "Exterior", True).DW_ColorFinish
                        If ExteriorFrameColor <> ExteriorSashColor And ExteriorSashColor <> "" Then
                            ExteriorFrameColor = ExteriorFrameColor & " Frame: " & ExteriorSashColor & " Sash"
                        End If
                    End If
                    WorkOrderDescription &= ExteriorFrameColor & " Exterior, "

                    ' An empty interior color is filled from the Exterior Color instruction, but
                    ' only for the one series named in the test. Other series keep an empty
                    ' interior segment.
                    If InteriorFrameColor = "" Then
                        If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Series")) = "Windquest Series" Then
                            InteriorFrameColor = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Exterior Color"))
                        End If
                    End If
                    WorkOrderDescription &= InteriorFrameColor & " Interior, "

                    Dim LockStyle As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Lock Style"))
                    ' From here on, each optional segment is added only when its instruction has
                    ' text. Divided Lites also skips the value "None".
                    If LockStyle.Length > 0 Then WorkOrderDescription &= LockStyle & " Lock, "

                    Dim DividedLite As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Divided Lites"))
                    If DividedLite <> "None" And DividedLite <> "" Then WorkOrderDescription &= DividedLite & ", "

                    ' Adds the reference to the order line this unit is factory mulled to,
                    ' labelled with the instruction's own name.
                    Dim FactoryMulledToMacPacOrderLine As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Mulled To MacPac Order# & Line#"))
                    If FactoryMulledToMacPacOrderLine <> "" Then WorkOrderDescription &= "Factory Mulled To MacPac Order# & Line# " & FactoryMulledToMacPacOrderLine & ", "

                    ' Vinyl units get extra jamb and casing stop wording. JambsApplied maps three
                    ' ways: "Yes" gives "Jambs Applied", "No" gives the depth plus "Jambs Loose",
                    ' and empty gives the depth plus "No Jambs". Any other answer adds nothing.
                    If CC_IsVinyl(CType(Common.Windows(0), WeltaRia.Window)) Then
                        If JambsApplied = "Yes" Then
                            WorkOrderDescription &= "Jambs Applied, "
                        ElseIf JambsApplied = "No" Then
                            WorkOrderDescription &= JambDepth & " Jambs, Jambs Loose, "
                        ElseIf JambsApplied = "" Then
                            WorkOrderDescription &= JambDepth & " Jambs, No Jambs, "
                        End If

                        Dim CasingStop As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                            "Casing-Jambs-Trim", "Casing Stops", True, "")
                        ' Casing stop answers map to short phrases. An unlisted answer, including
                        ' an empty one, adds nothing.
                        If CasingStop = "Yes, Applied" Then
                            WorkOrderDescription &= "Casing Stop Applied, "
                        ElseIf CasingStop = "Yes, Shipped Loose" Then
                            WorkOrderDescription &= "Casing Stop Loose, "
                        ElseIf CasingStop = "None" Then
                            WorkOrderDescription &= "No Casing Stop, "
                        End If

                        ' Only the All Sides Offset answer is reported; any other answer produces
                        ' no text.
                        Dim OffsetJambs As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs", True, "")
                        If OffsetJambs = "All Sides Offset" Then
                            WorkOrderDescription &= "All Sides Offset Jambs, "
                        End If
                    End If


                    Dim UnitModel As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model"))
                    Dim ScreenType As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Screen"))
                    Dim PelicolaColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Screen Color"))
                    ' A swinging screen on a push-out model adds the screen type and the insert
                    ' color. This segment has no trailing separator, so the order references from
                    ' the tail follow it directly.
                    If (UnitModel = "Push Out" Or UnitModel = "EP Push Out") And ScreenType = "Swinging Screen" Then
                        WorkOrderDescription &= ScreenType & ", " & PelicolaColor & " Screen Insert"
                    End If
                ' Frame Only describes the frame from the root node's instructions. Unlike
                ' Complete Unit, it keeps the type prefix at the start.
                Case "Frame Only"
                    Dim WindowProduct As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Product Type"))

                    ' When the Model is the wood complementary model and the product name starts
                    ' with the series it complements, that series name is swapped for the model
                    ' name. For example, "SeriesX-Casement" becomes "ModelY-Casement".
                    If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Wood" AndAlso WindowProduct.StartsWith("Ultra Series") Then
                        WindowProduct = "Complementary Forgent - Wood" & WindowProduct.Replace("Ultra Series", "")
                    End If

                    ' An empty product type also drops the Frame Only marker, because both are
                    ' added together.
                    If WindowProduct.Length > 0 Then WorkOrderDescription &= WindowProduct & ", Frame Only, "

                    Dim FrameAssemblyInstructions As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Frame Assembly"))
                    If FrameAssemblyInstructions.Length > 0 Then WorkOrderDescription &= FrameAssemblyInstructions & ", "

                    Dim FrameSize As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Box Size"))
                    If FrameSize.Length > 0 Then WorkOrderDescription &= "Overall Frame Size: " & FrameSize & ", "


                    ' OverallSize is the raw Box Size instruction, so it stays empty when that
                    ' instruction is missing.
                    OverallSize = FrameSize



                    If tempMultilevelBom Is Nothing Then Exit Select
                    Dim ExteriorColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Exterior_Frame"))
                    If ExteriorColor.Length > 0 Then WorkOrderDescription &= ExteriorColor & " Exterior, "
                    Dim InteriorColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Interior_Frame"))
                    If InteriorColor.Length > 0 Then WorkOrderDescription &= InteriorColor & " Interior, "

                    ' Vinyl frames repeat the Complete Unit jamb and casing stop logic, except
                    ' that the jamb depth precedes every jamb answer, including "Yes".
                    If CC_IsVinyl(CType(Common.Windows(0), WeltaRia.Window)) Then
                        Dim WindowJambPvc As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Overall Jamb Depth (Fractional Inches)"))
                        If WindowJambPvc = "" Then
                            WindowJambPvc = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                                "Casing-Jambs-Trim", "Jamb Depth", True, "")
                        End If

                        Dim WindowJambsApplied As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                            "Casing-Jambs-Trim", "Jambs Applied", True, "")
                        If WindowJambsApplied = "Yes" Then
                            WorkOrderDescription = WorkOrderDescription & WindowJambPvc & " Jambs, Jambs Applied, "
                        ElseIf WindowJambsApplied = "No" Then
                            WorkOrderDescription = WorkOrderDescription & WindowJambPvc & " Jambs, Jambs Loose, "
                        ElseIf WindowJambsApplied = "" Then
                            WorkOrderDescription = WorkOrderDescription & WindowJambPvc & " Jambs, No Jambs, "
                        End If

                        Dim CasingStopPvc As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                            "Casing-Jambs-Trim", "Casing Stops", True, "")
                        If CasingStopPvc = "Yes, Applied" Then
                            WorkOrderDescription &= "Casing Stop Applied, "
                        ElseIf CasingStopPvc = "Yes, Shipped Loose" Then
                            WorkOrderDescription &= "Casing Stop Loose, "
                        ElseIf CasingStopPvc = "None" Then
                            WorkOrderDescription &= "No Casing Stop, "
                        End If

                        Dim WindowoffsetJambs As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                        "Casing-Jambs-Trim", "Offset Jambs", True, "")
                        If WindowoffsetJambs = "All Sides Offset" Then
                            WorkOrderDescription &= "All Sides Offset Jambs, "
                        End If
                    End If

                ' All sash and panel types share one branch. The type text decides the label
                ' search, the measurement wording and which fallbacks apply.
                Case "Sash Only", "Operating Panel", "Operating Panel with Astragal", "Stationary Panel", _
                "Stationary Panel LH", "Stationary Panel RH", "Door Panel 1", "Door Panel 2", "Door Panel 3", "Door Panel 4", _
                "Door Panel 5", "Door Panel 6", "Door Panel 7", "Door Panel 8", "Door Panel 9", "Door Panel 10", "Door Panel 11", _
                "Door Panel 12", "Door Panel 13", "Door Panel 14", "Door Panel 15", "Door Panel 16", "Door Panel 17", "Door Panel 18", _
                "Panel 1", "Panel 2", "Panel 3", "Panel 4", "Panel 5", "Panel 6", "Panel 7", "Panel 8", "Panel 9", "Panel 10", _
                "Panel 11", "Panel 12", "Panel 13", "Panel 14", "Panel 15", "Panel 16", "Panel 17", "Panel 18", _
                "Operating Panel 1", "Operating Panel 2", "Operating Panel 3", "Operating Panel 4", "Stationary Panel 1", "Stationary Panel 2", _
                "Stationary Panel 3", "Stationary Panel 4", "Bottom Sash", "Top Sash", "Right Sash", "Left Sash", "Center Sash"

                    Dim WindowProduct As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Product Type"))

                    ' Sash kit products move the type after the product. The description is
                    ' cleared, so product "X Sash Kits" with type "Top Sash" gives "X Sash Kits,
                    ' Top Sash, " instead of starting with the type.
                    If WindowProduct.Contains("Sash Kits") Then
                        WindowProduct &= ", " & WorkOrderTypeFromDimensionSheet
                        WorkOrderDescription = ""
                    End If


                    ' Each of the two complementary models swaps its own complemented series name
                    ' in the product. A product without that prefix is left unchanged.
                    If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Wood" Then
                        If WindowProduct.StartsWith("Ultra Series") Then WindowProduct = "Complementary Forgent - Wood" & WindowProduct.Replace("Ultra Series", "")
                    ElseIf GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Glastra" Then
                        If WindowProduct.StartsWith("Teutonic Series") Then WindowProduct = "Complementary Forgent - Glastra" & WindowProduct.Replace("Teutonic Series", "")
                    End If

                    If WindowProduct.Length > 0 Then WorkOrderDescription &= WindowProduct & ", "

                    ' The visual indicator comes from the original window whose first
                    ' bill-of-materials node is the very same object as this line's root node. Is
                    ' compares references, so an equal but separate node does not match.
                    Dim VisualIndicator As String = ""
                    If OriginalCommon.Windows.Count <> 0 Then
                        For Each TempTempWindow As WeltaRia.AWindow In OriginalCommon.Windows
                            If TempTempWindow.MultiLevelBOM.Count > 0 Then
                                If TempTempWindow.MultiLevelBOM.Item(0) Is CType(tempMultilevelBom, MultilevelBom) Then
                                    VisualIndicator = TempTempWindow.VisualIndicator
                                    Exit For
                                End If
                            End If
                        Next TempTempWindow
                    End If
                    If VisualIndicator.Length > 0 Then WorkOrderDescription = WorkOrderDescription & VisualIndicator & ", "

                    If tempMultilevelBom Is Nothing Then Exit Select

                    Dim SashInstInfo As String = ""
                    Dim SashLabel As String = ""
                    ' For Sash Only, the root node's direct children are searched, and the first
                    ' non-removed child whose name contains Sash or Panel ends the loop. Its Panel
                    ' Installation Order is always used. The label is the child's name when that
                    ' name contains Sash, and its Panel Label otherwise.
                    If WorkOrderTypeFromDimensionSheet = "Sash Only" Then
                        For Each TempMultilevelBom2 As MultilevelBom In CType(tempMultilevelBom, MultilevelBom)
                            If (TempMultilevelBom2.Name.Contains("Sash") Or TempMultilevelBom2.Name.Contains("Panel")) And TempMultilevelBom2.Instructions("RemoveAssembly") Is Nothing Then
                                SashInstInfo = GetInstructionValues(TempMultilevelBom2.Instructions("Panel Installation Order"))
                                SashLabel = GetInstructionValues(TempMultilevelBom2.Instructions("Panel Label"))
                                If Not TempMultilevelBom2.Name.Contains("Sash") Then
                                    Exit For 'Only want to exit for on the Panel instructions if it has Sash in the name.(Find Sash First)
                                Else
                                    SashLabel = TempMultilevelBom2.Name
                                    Exit For
                                End If
                            End If
                        Next
                    ElseIf WorkOrderTypeFromDimensionSheet.StartsWith("Panel ") Then
                        ' Types that start with "Panel " search Common's top-level nodes instead.
                        ' There is no early exit, so the last matching node's installation order
                        ' and label win, even when they are empty.
                        For Each TempMultilevelBom2 As MultilevelBom In Common.MultiLevelBOM
                            If (TempMultilevelBom2.Name.Contains("Sash") Or TempMultilevelBom2.Name.Contains("Panel")) And TempMultilevelBom2.Instructions("RemoveAssembly") Is Nothing Then
                                SashInstInfo = GetInstructionValues(TempMultilevelBom2.Instructions("Panel Installation Order"))
                                SashLabel = GetInstructionValues(TempMultilevelBom2.Instructions("Panel Label"))
                            End If
                        Next
                    End If

                    ' Fallback label by name matching. And binds tighter than Or, so any one of
                    ' three pairs matches: Top in both, Bottom in both, or "Panel " in both with
                    ' lift-and-slide set. The last matching top-level node wins.
                    If SashLabel = "" Then
                        For Each TempMultilevelBom2 As MultilevelBom In Common.MultiLevelBOM
                            If WorkOrderTypeFromDimensionSheet.Contains("Top") And TempMultilevelBom2.Name.Contains("Top") _
                            Or WorkOrderTypeFromDimensionSheet.Contains("Bottom") And TempMultilevelBom2.Name.Contains("Bottom") _
                        Or WorkOrderTypeFromDimensionSheet.Contains("Panel ") And TempMultilevelBom2.Name.Contains("Panel ") And bLiftandSlide = True Then
                                SashLabel = TempMultilevelBom2.Name
                            End If
                        Next
                    End If
                    ' The label comes before the installation order, and each is skipped when
                    ' empty.
                    If SashLabel.Length > 0 Then WorkOrderDescription = WorkOrderDescription & SashLabel & ", "
                    If SashInstInfo.Length > 0 Then WorkOrderDescription = WorkOrderDescription & SashInstInfo & ", "

                    Dim SashOSMWidth As String = ""
                    Dim SashOSMHeight As String = ""
                    ' Except for the one series named here, top-level nodes are scanned in three
                    ' tiers: Sash OSM, then Panel OSM, then Individual Panel sizes. The width
                    ' decides whether to drop to the next tier, and the height always comes from
                    ' the same tier. The last matching node wins.
                    If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Series")) <> "VistaLuxe Collection AL" Then
                        For Each TempMultilevelBom2 As MultilevelBom In Common.MultiLevelBOM
                            If TempMultilevelBom2.Name.Contains("Sash") Or TempMultilevelBom2.Name.Contains("Panel") Then
                                SashOSMWidth = GetInstructionValues(TempMultilevelBom2.Instructions("Sash OSM Width (Fractional Inches)"))
                                SashOSMHeight = GetInstructionValues(TempMultilevelBom2.Instructions("Sash OSM Height (Fractional Inches)"))
                                If SashOSMWidth.Length = 0 Then
                                    SashOSMWidth = GetInstructionValues(TempMultilevelBom2.Instructions("Panel OSM Width (Fractional Inches)"))
                                    SashOSMHeight = GetInstructionValues(TempMultilevelBom2.Instructions("Panel OSM Height (Fractional Inches)"))
                                    If SashOSMWidth.Length = 0 Then
                                        SashOSMWidth = GetInstructionValues(TempMultilevelBom2.Instructions("Individual Panel Width (Fractional Inches)"))
                                        SashOSMHeight = GetInstructionValues(TempMultilevelBom2.Instructions("Individual Panel Height (Fractional Inches)"))
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' The measurement label follows the type: any type containing "Panel" says
                    ' Panel, and all others say Sash. The height and its separator are added only
                    ' when the height has text.
                    If SashOSMWidth.Length > 0 Then
                        If WorkOrderTypeFromDimensionSheet.Contains("Panel") Then
                            WorkOrderDescription &= "Panel Outside Measurement: " & SashOSMWidth & " X "
                            If SashOSMHeight.Length > 0 Then WorkOrderDescription &= SashOSMHeight & ", "
                        Else
                            WorkOrderDescription &= "Sash Outside Measurement: " & SashOSMWidth & " X "
                            If SashOSMHeight.Length > 0 Then WorkOrderDescription &= SashOSMHeight & ", "
                        End If
                        OverallSize = SashOSMWidth & " X " & SashOSMHeight
                    Else
                        ' When the top-level nodes gave no size, the root node itself is tried,
                        ' Sash OSM first and Panel OSM second.
                        SashOSMWidth = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Sash OSM Width (Fractional Inches)"))
                        SashOSMHeight = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Sash OSM Height (Fractional Inches)"))
                        If SashOSMWidth.Length = 0 Then
                            SashOSMWidth = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Panel OSM Width (Fractional Inches)"))
                            SashOSMHeight = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Panel OSM Height (Fractional Inches)"))
                        End If
                        ' Next come top-level nodes whose names share Top or Bottom with the type,
                        ' again with the last match winning.
                        If SashOSMWidth.Length = 0 Then
                            For Each TempMultilevelBom2 As MultilevelBom In Common.MultiLevelBOM
                                If WorkOrderTypeFromDimensionSheet.Contains("Top") And TempMultilevelBom2.Name.Contains("Top") _
                                Or WorkOrderTypeFromDimensionSheet.Contains("Bottom") And TempMultilevelBom2.Name.Contains("Bottom") Then
                                    SashOSMWidth = GetInstructionValues(TempMultilevelBom2.Instructions("Sash OSM Width (Fractional Inches)"))
                                    SashOSMHeight = GetInstructionValues(TempMultilevelBom2.Instructions("Sash OSM Height (Fractional Inches)"))
                                End If
                            Next
                        End If
                        ' If there is still no size, panel types outside the excluded series look
                        ' for a ready-made "Panel OSM" value on top-level panel nodes. That value
                        ' is added as it stands, with no trailing separator, and it also becomes
                        ' OverallSize.
                        If SashOSMWidth.Length = 0 AndAlso GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Series")) <> "VistaLuxe Collection AL" Then
                            For Each TempMultilevelBom2 As MultilevelBom In Common.MultiLevelBOM
                                If WorkOrderTypeFromDimensionSheet.Contains("Panel") And TempMultilevelBom2.Name.Contains("Panel") Then
                                    If Not TempMultilevelBom2.Instructions("Panel OSM") Is Nothing Then
                                        WorkOrderDescription &= "Panel Outside Measurement: " & TempMultilevelBom2.Instructions("Panel OSM").Value
                                        OverallSize = TempMultilevelBom2.Instructions("Panel OSM").Value
                                    End If
                                End If
                            Next
                        End If
                        ' For Sash Only, the root node's children whose names contain Sash are
                        ' tried last, and the last such child wins.
                        If SashOSMWidth.Length = 0 And WorkOrderTypeFromDimensionSheet = "Sash Only" Then
                            For Each TempMultilevelBom2 As MultilevelBom In CType(tempMultilevelBom, MultilevelBom)
                                If TempMultilevelBom2.Name.Contains("Sash") Then
                                    SashOSMWidth = GetInstructionValues(TempMultilevelBom2.Instructions("Sash OSM Width (Fractional Inches)"))
                                    SashOSMHeight = GetInstructionValues(TempMultilevelBom2.Instructions("Sash OSM Height (Fractional Inches)"))
                                End If
                            Next
                        End If

                        ' The text check prevents a second measurement when the Panel OSM step
                        ' already wrote one.
                        If Not WorkOrderDescription.Contains("Panel Outside Measurement:") Then
                            If WorkOrderTypeFromDimensionSheet.Contains("Panel") And SashOSMWidth.Length <> 0 Then
                                WorkOrderDescription &= "Panel Outside Measurement: " & SashOSMWidth & " X " & SashOSMHeight & ", "
                            ElseIf SashOSMWidth.Length <> 0 Then
                                WorkOrderDescription &= "Sash Outside Measurement: " & SashOSMWidth & " X " & SashOSMHeight & ", "
                            End If
                            OverallSize = SashOSMWidth & " X " & SashOSMHeight
                        End If
                    End If


                    If tempMultilevelBom Is Nothing Then Exit Select

                    ' Sash and panel types use the sash color instructions, not the frame ones.
                    Dim ExteriorColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Exterior_Sash"))
                    If ExteriorColor.Length > 0 Then WorkOrderDescription &= ExteriorColor & " Exterior, "
                    Dim InteriorColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Interior_Sash"))
                    If InteriorColor.Length > 0 Then WorkOrderDescription &= InteriorColor & " Interior, "

                    Dim LockStyle As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Lock Style"))
                    If LockStyle.Length > 0 Then WorkOrderDescription &= LockStyle & " Lock, "

                    ' The factory-install note names the target line from Which Line to Install
                    ' and has no trailing separator.
                    Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                    If FactoryInstall = "Yes" Then WorkOrderDescription &= "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))

                ' Combination Only follows the pattern of the sash branch: product, visual
                ' indicator, sub unit, color, then box size.
                Case "Combination Only"

                    Dim WindowProduct As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Product Type"))

                    ' An empty product type also drops the Combination Only marker, because both
                    ' are added together.
                    If WindowProduct.Length > 0 Then WorkOrderDescription &= WindowProduct & ", Combination Only, "

                    If tempMultilevelBom Is Nothing Then Exit Select

                    Dim VisualIndicator As String = ""
                    If OriginalCommon.Windows.Count <> 0 Then
                        For Each TempTempWindow As WeltaRia.AWindow In OriginalCommon.Windows
                            If TempTempWindow.MultiLevelBOM.Count > 0 Then
                                If TempTempWindow.MultiLevelBOM.Item(0) Is CType(tempMultilevelBom, MultilevelBom) Then
                                    VisualIndicator = TempTempWindow.VisualIndicator
                                    Exit For
                                End If
                            End If
                        Next TempTempWindow
                    End If
                    If VisualIndicator.Length > 0 Then WorkOrderDescription = WorkOrderDescription & VisualIndicator & ", "

                    ' Sub Unit Type wins. For Which Sub Unit is read only when Sub Unit Type is
                    ' empty.
                    Dim SubUnitType As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Sub Unit Type"))
                    If SubUnitType.Length = 0 Then SubUnitType = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("For Which Sub Unit"))
                    If SubUnitType.Length > 0 Then WorkOrderDescription &= SubUnitType & ", "

                    Dim CombinationColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Combination Color"))
                    If CombinationColor.Length > 0 Then WorkOrderDescription &= CombinationColor & ", "

                    Dim FrameSize As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Box Size"))
                    ' The box size is labelled as the size of the unit that this combination
                    ' belongs to.
                    If FrameSize.Length > 0 Then WorkOrderDescription &= "For Overall Unit Frame Size: " & FrameSize & ", "

                    Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                    If FactoryInstall = "Yes" Then WorkOrderDescription &= "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))

                ' Both jambliner types rebuild the description from the type, then add product,
                ' box size, visual indicator, sub unit and color.
                Case "Jambliner Only", "Jambliner"

                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "

                    Dim WindowProduct As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Product Type"))

                    If WindowProduct.Length > 0 Then WorkOrderDescription &= WindowProduct & ", "

                    If tempMultilevelBom Is Nothing Then Exit Select
                    Dim FrameSize As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Box Size"))
                    If FrameSize.Length > 0 Then WorkOrderDescription &= "Overall Frame Size: " & FrameSize & ", "

                    Dim VisualIndicator As String = ""
                    If OriginalCommon.Windows.Count <> 0 Then
                        For Each TempTempWindow As WeltaRia.AWindow In OriginalCommon.Windows
                            If TempTempWindow.MultiLevelBOM.Count > 0 Then
                                If TempTempWindow.MultiLevelBOM.Item(0) Is CType(tempMultilevelBom, MultilevelBom) Then
                                    VisualIndicator = TempTempWindow.VisualIndicator
                                    Exit For
                                End If
                            End If
                        Next TempTempWindow
                    End If
                    If VisualIndicator.Length > 0 Then WorkOrderDescription = WorkOrderDescription & VisualIndicator & ", "

                    Dim SubUnitType As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Sub Unit Type"))
                    If SubUnitType.Length = 0 Then SubUnitType = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("For Which Sub Unit"))
                    If SubUnitType.Length > 0 Then WorkOrderDescription &= SubUnitType & ", "

                    Dim JamblinerColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Jambliner Color"))
                    ' Jambliner Color is preferred, and the plain Jambliner instruction is the
                    ' fallback.
                    If JamblinerColor.Length = 0 Then JamblinerColor = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Jambliner"))
                    If JamblinerColor.Length > 0 Then WorkOrderDescription &= JamblinerColor & ", "

                    Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                    If FactoryInstall = "Yes" Then WorkOrderDescription &= "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))

                ' Every glass type, numbered or positioned, shares this branch. Values come from a
                ' Glass node under the root when one is found, and from the root node itself
                ' otherwise.
                Case "Glass Only", "Glass", "Glass 1", "Glass 2", "Glass 3", "Glass 4", "Glass 5", "Glass 6", "Glass 7", "Glass 8", _
                     "Glass 9", "Glass 10", "Glass 11", "Glass 12", "Glass 13", "Glass 14", "Glass 15", "Glass 16", "Glass 17", "Glass 18", _
                     "Operating Glass 1", "Operating Glass 2", "Stationary Glass 1", "Stationary Glass 2", "Left Glass", "Right Glass", _
                     "Left/Center Glass", "Right/Center Glass", "Center Glass"

                    Dim GlassOSM As String = ""
                    Dim PartDescription As String = ""
                    Dim GlassType As String = ""
                    Dim GlassSpacer As String = ""
                    Dim TermperedOrNot As String = ""
                    Dim GlassPartGrilleType As String = ""
                    Dim GrilleDivisionTypeGlass As String = ""
                    Dim DividedLite As String = ""
                    Dim ObscureOpaque As String = ""

                    Dim tempGlaziingBead As String = ""
                    Dim IsThereNothingToAdd As Boolean
                    Dim tempMultilevelBomGlass As MultilevelBom = Nothing

                    Dim GlassPanelLabel As String = ""

                    ' When Common has no windows, the glass node is looked for among Common's
                    ' top-level nodes instead of under the root node.
                    IsThereNothingToAdd = (Common.Windows.Count = 0)

                    If tempMultilevelBom Is Nothing Then Exit Select

                    ' Searches the root node's children and grandchildren for a node named exactly
                    ' "Glass" that has no RemoveAssembly instruction.
                    If Not IsThereNothingToAdd Then
                        For Each tempTempMultilevelBom As MultilevelBom In tempMultilevelBom
                            If tempTempMultilevelBom.Name = "Glass" And tempTempMultilevelBom.Instructions("RemoveAssembly") Is Nothing Then
                                tempMultilevelBomGlass = tempTempMultilevelBom
                                Exit For
                            End If
                            For Each tempTempMultilevelBom1 As MultilevelBom In tempTempMultilevelBom
                                If tempTempMultilevelBom1.Name = "Glass" And tempTempMultilevelBom1.Instructions("RemoveAssembly") Is Nothing Then
                                    tempMultilevelBomGlass = tempTempMultilevelBom1
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                    ' The top-level fallback does not check RemoveAssembly.
                    If tempMultilevelBomGlass Is Nothing And IsThereNothingToAdd Then
                        For Each tempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                            If tempTempMultilevelBom.Name = "Glass" Then
                                tempMultilevelBomGlass = tempTempMultilevelBom
                                Exit For
                            End If
                        Next
                    End If

                    ' With no Glass node, the root node stands in for it. If the root has no Glass
                    ' OSM, one is added for each glass piece of the original windows. Width and
                    ' height are rounded to the nearest 1/64 inch (0.015625) and given an inch
                    ' mark, so a width of 23.3 becomes 23 19/64.
                    If tempMultilevelBomGlass Is Nothing Then
                        tempMultilevelBomGlass = tempMultilevelBom

                        If tempMultilevelBom.Instructions("Glass OSM") Is Nothing Then
                            For Each tempWin As WeltaRia.AWindow In OriginalCommon.Windows
                                For Each tempGlass As WeltaRia.Glass In tempWin.glass
                                    Dim GlassWidth As String = convertdecimaltofraction(tempGlass.Width, 0.015625, TormeVex.GeneralMath.RoundDirection.Closest) & Chr(34)
                                    Dim GlassHeight As String = convertdecimaltofraction(tempGlass.Height, 0.015625, TormeVex.GeneralMath.RoundDirection.Closest) & Chr(34)
                                    AddNewAssembyInstruction(tempMultilevelBom, "Glass OSM", GlassWidth & " X " & GlassHeight)

                                Next tempGlass
                            Next
                        End If
                    End If



                    If Not tempMultilevelBomGlass Is Nothing Then
                        ' When the glass node leaves a value empty, the description, type, spacer,
                        ' tempered and obscure values fall back to the root node. OSM, divided
                        ' lites, grille and panel label do not fall back.
                        GlassOSM = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Glass OSM"))
                        PartDescription = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Glass"))
                        If PartDescription = "" Then PartDescription = GetInstructionValues(tempMultilevelBom.Instructions("Glass"))
                        'GlassType--isn't set per part in Glass.inf. So if we aren't specified GlassType at the glass level use general.
                        GlassType = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Glass Type"))
                        If GlassType = "" Then GlassType = GetInstructionValues(tempMultilevelBom.Instructions("Glass Type"))
                        GlassSpacer = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Glass Spacer"))
                        If GlassSpacer = "" Then GlassSpacer = GetInstructionValues(tempMultilevelBom.Instructions("Glass Spacer"))
                        TermperedOrNot = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Tempered"))
                        If TermperedOrNot = "" Then TermperedOrNot = GetInstructionValues(tempMultilevelBom.Instructions("Tempered"))
                        ' Tempered is reduced to one word. Only "Yes" prints "Tempered"; "No",
                        ' empty or any other value prints nothing.
                        If TermperedOrNot = "Yes" Then TermperedOrNot = "Tempered" Else TermperedOrNot = ""
                        ObscureOpaque = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Obscure / Opaque Glass"))
                        If ObscureOpaque = "" Then ObscureOpaque = GetInstructionValues(tempMultilevelBom.Instructions("Obscure / Opaque Glass"))
                        ' "None" is dropped in the same way as an empty value.
                        If ObscureOpaque = "None" Then ObscureOpaque = ""
                        DividedLite = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Divided Lites"))
                        GlassPartGrilleType = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Grille Pattern"))
                        GrilleDivisionTypeGlass = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Grille Division Type"))

                        GlassPanelLabel = GetInstructionValues(CType(tempMultilevelBomGlass, MultilevelBom).Instructions("Panel Label"))
                    End If
                    ' A panel label replaces the whole prefix, so the OSM follows it without a
                    ' comma, for example "Glass [P2] 23 X 35, ".
                    If GlassPanelLabel.Length > 0 Then WorkOrderDescription = "Glass [" & GlassPanelLabel & "] "
                    If GlassOSM.Length > 0 Then
                        WorkOrderDescription = WorkOrderDescription & GlassOSM & ", "
                        OverallSize = GlassOSM
                    End If
                    If PartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & PartDescription & ", "
                    If GlassType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassType & ", "
                    If GlassSpacer.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassSpacer & ", "
                    If TermperedOrNot.Length > 0 Then WorkOrderDescription = WorkOrderDescription & TermperedOrNot & ", "
                    If ObscureOpaque.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ObscureOpaque & ", "
                    If DividedLite.Length > 0 Then WorkOrderDescription = WorkOrderDescription & DividedLite & ", "
                    If GlassPartGrilleType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassPartGrilleType & ", "
                    If GrilleDivisionTypeGlass.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GrilleDivisionTypeGlass & ", "
                    ' The glazing bead is read from the root node only, even when a separate glass
                    ' node was found.
                    tempGlaziingBead = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Glazing Bead"))
                    If tempGlaziingBead.Length > 0 Then
                        WorkOrderDescription = WorkOrderDescription & "Glazing Bead " & tempGlaziingBead & ", "
                    End If


                    Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                    If FactoryInstall = "Yes" Then WorkOrderDescription &= "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))

                ' PDL kits take their colors from the root node. The grille pattern and division
                ' type come from the first child, or grandchild, whose name contains "PDL".
                Case "PDL Kit"

                    Dim GrilleFinish As String = ""
                    Dim GrilleColorInterior As String = ""
                    Dim grillePattern = ""
                    Dim grilleDivisionType = ""
                    Dim PDLGrilleComponentPart = ""
                    Dim tempGrilleMultilevelBom As MultilevelBom = Nothing
                    If Not tempMultilevelBom Is Nothing Then
                        ' A matching direct child ends the search at once. Grandchildren are
                        ' examined only under children whose names do not contain PDL.
                        For Each tempTempMultilevelBom As MultilevelBom In CType(tempMultilevelBom, MultilevelBom)
                            If tempTempMultilevelBom.Name.Contains("PDL") Then
                                tempGrilleMultilevelBom = tempTempMultilevelBom
                                Exit For
                            Else
                                For Each tempTempMultilevelBom2 As MultilevelBom In tempTempMultilevelBom
                                    If tempTempMultilevelBom2.Name.Contains("PDL") Then
                                        tempGrilleMultilevelBom = tempTempMultilevelBom2
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        GrilleFinish = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Exterior_PDL"))
                        GrilleColorInterior = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Interior_PDL"))
                    End If

                    If Not tempGrilleMultilevelBom Is Nothing Then
                        grillePattern = GetInstructionValues(CType(tempGrilleMultilevelBom, MultilevelBom).Instructions("Grille Pattern"))
                        grilleDivisionType = GetInstructionValues(CType(tempGrilleMultilevelBom, MultilevelBom).Instructions("Grille Division Type"))
                    End If

                    ' The component part segment is read from the root node outside the Nothing
                    ' check above, so it depends on the root node that the outer test already
                    ' required.
                    PDLGrilleComponentPart = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Component Part"))

                    If GrilleFinish.Length > 0 Then WorkOrderDescription &= GrilleFinish & " Exterior, "
                    If GrilleColorInterior.Length > 0 Then WorkOrderDescription &= GrilleColorInterior & " Interior, "
                    If grillePattern.Length > 0 Then WorkOrderDescription &= grillePattern & ", "
                    If grilleDivisionType.Length > 0 Then WorkOrderDescription &= grilleDivisionType & ", "
                    If PDLGrilleComponentPart.Length > 0 Then WorkOrderDescription &= PDLGrilleComponentPart & ", "

                ' All grille types share this branch. The window count it checks belongs to the
                ' original line, not to Common.
                Case "Grille Only", "Removable Grille", "Operating Grille 1", "Operating Grille 2", "Stationary Grille 1", "Stationary Grille 2", _
                     "Grille 1", "Grille 2", "Grille 3", "Grille 4", "Grille 5", "Grille 6", "Grille 7", "Grille 8", "Grille 9", "Grille 10", _
                     "Grille 11", "Grille 12", "Grille 13", "Grille 14", "Grille 15", "Grille 16", "Grille 17", "Grille 18", "Stationary Grille", _
                     "Active Grille", "Center Grille", "Right/Center Grille", "Left/Center Grille", "Left Grille", "Right Grille"

                    Dim GrilleOSM As String = ""
                    Dim GrilleFinish As String = ""
                    Dim GrillePartGrilleType As String = ""
                    Dim grilletempMultilevelBom As MultilevelBom = Nothing
                    Dim NumberWide As String = ""
                    Dim NumberHigh As String = ""
                    Dim IsThereNothingToAdd As Boolean

                    Dim GrillePanelLabel As String = ""

                    IsThereNothingToAdd = (OriginalCommon.Windows.Count = 0)

                    If tempMultilevelBom Is Nothing Then Exit Select

                    ' The first direct child of the root whose name contains Grille or Wood
                    ' Removable, and which is not removed, supplies the grille details.
                    If Not IsThereNothingToAdd Then
                        For Each tempGrilleTempMultilevelBom As MultilevelBom In CType(tempMultilevelBom, MultilevelBom)
                            If (tempGrilleTempMultilevelBom.Name.Contains("Grille") Or tempGrilleTempMultilevelBom.Name.Contains("Wood Removable")) And tempGrilleTempMultilevelBom.Instructions("RemoveAssembly") Is Nothing Then
                                grilletempMultilevelBom = tempGrilleTempMultilevelBom
                                Exit For
                            ElseIf Not grilletempMultilevelBom Is Nothing Then
                                Exit For
                            End If
                        Next
                    End If
                    ' When the original line has no windows, Common's top-level nodes are searched
                    ' without the RemoveAssembly test.
                    If grilletempMultilevelBom Is Nothing And IsThereNothingToAdd Then
                        For Each tempGrilleTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                            If tempGrilleTempMultilevelBom.Name.Contains("Grille") Or tempGrilleTempMultilevelBom.Name.Contains("Wood Removable") Then
                                grilletempMultilevelBom = tempGrilleTempMultilevelBom
                                Exit For
                            End If
                        Next
                    End If

                    If Not tempMultilevelBom Is Nothing Then
                        ' Grille finish prefers the root node instruction and then the Grille
                        ' Finish question on the first original window. It is always labelled
                        ' Interior.
                        GrilleFinish = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_ColorFinish_Wood Removable"))
                        If GrilleFinish = "" Then
                            GrilleFinish = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0), _
                               "Species-Finish-Color", "Grille Finish", True, "")
                        End If
                    End If
                    If Not grilletempMultilevelBom Is Nothing Then
                        GrillePartGrilleType = GetInstructionValues(CType(grilletempMultilevelBom, MultilevelBom).Instructions("Grille Pattern"))
                        NumberWide = GetInstructionValues(CType(grilletempMultilevelBom, MultilevelBom).Instructions("Number Wide"))
                        NumberHigh = GetInstructionValues(CType(grilletempMultilevelBom, MultilevelBom).Instructions("Number High"))
                        GrilleOSM = GetInstructionValues(CType(grilletempMultilevelBom, MultilevelBom).Instructions("Grille OSM"))
                        GrillePanelLabel = GetInstructionValues(CType(grilletempMultilevelBom, MultilevelBom).Instructions("Panel Label"))
                    End If
                    ' A panel label replaces the description prefix, as in the glass branch,
                    ' giving for example "Grille [P1] ".
                    If GrillePanelLabel.Length > 0 Then WorkOrderDescription = "Grille [" & GrillePanelLabel & "] "
                    If GrilleFinish.Length > 0 Then WorkOrderDescription &= GrilleFinish & " Interior, "
                    If GrillePartGrilleType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GrillePartGrilleType & ", "
                    ' The counts read as "3 Wide X 2 High, ". The separator after Wide comes only
                    ' with the High part.
                    If NumberWide.Length > 0 Then WorkOrderDescription = WorkOrderDescription & NumberWide & " Wide"
                    If NumberHigh.Length > 0 Then WorkOrderDescription = WorkOrderDescription & " X " & NumberHigh & " High, "
                    If GrilleOSM.Length > 0 Then WorkOrderDescription = WorkOrderDescription & "Grille OSM: " & GrilleOSM & ", "
                    ' OverallSize is the grille OSM. When the OSM is empty, no Overall Size is
                    ' written.
                    OverallSize = GrilleOSM
                    Dim SubUnitType As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Sub Unit Type"))
                    ' This branch labels the sub unit, unlike the combination and jambliner
                    ' branches, and it has no For Which Sub Unit fallback.
                    If (SubUnitType.Length) > 0 Then WorkOrderDescription = WorkOrderDescription & "Sub Unit: " & SubUnitType & ", "
                    Dim FactoryInstall As String
                    FactoryInstall = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                    If FactoryInstall = "Yes" Then WorkOrderDescription &= "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))

                Case "Astragal Only"
                    If tempMultilevelBom Is Nothing Then
                        Exit Select
                    End If

                    ' Astragal Only uses the same wood-model swap as Frame Only, then adds the box
                    ' size.
                    Dim WindowProduct As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Product Type"))
                    If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Wood" AndAlso WindowProduct.StartsWith("Ultra Series") Then
                        WindowProduct = "Complementary Forgent - Wood" & WindowProduct.Replace("Ultra Series", "")
                    End If
                    If WindowProduct.Length > 0 Then WorkOrderDescription &= WindowProduct & ", "

                    Dim FrameSize As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Box Size"))
                    If FrameSize.Length > 0 Then WorkOrderDescription &= "Overall Frame Size: " & FrameSize & ", "

                    ' OverallSize for an astragal is its height alone.
                    Dim AstragalHeight As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Box Size Height (Fractional Inches)"))
                    If AstragalHeight.Length > 0 Then
                        OverallSize = AstragalHeight
                    End If

                    ' Frame colors are preferred, and sash colors fill in when the frame
                    ' instruction is empty.
                    Dim ExteriorColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Exterior_Frame"))
                    If ExteriorColor.Length = 0 Then ExteriorColor = GetInstructionValues(tempMultilevelBom.Instructions("DW_Color_Exterior_Sash"))
                    If ExteriorColor.Length > 0 Then WorkOrderDescription &= ExteriorColor & " Exterior, "

                    Dim InteriorColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_Color_Interior_Frame"))
                    If InteriorColor.Length = 0 Then InteriorColor = GetInstructionValues(tempMultilevelBom.Instructions("DW_Color_Interior_Sash"))
                    If InteriorColor.Length > 0 Then WorkOrderDescription &= InteriorColor & " Interior, "

                    Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                    If FactoryInstall = "Yes" Then WorkOrderDescription = WorkOrderDescription & "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))

                ' Field mull kits show frame colors from the species-finish lookup on the first
                ' original window. The lookup is guarded against a missing or windowless original
                ' line.
                Case "Field Mull Kit"
                    If Not OriginalCommon Is Nothing AndAlso OriginalCommon.Windows.Count > 0 Then
                        Dim ManufacOpening As String = GetSpeciesFinishColorDescription(CType(OriginalCommon.Windows(0), WeltaRia.Window), "Frame", "Exterior", True).DW_ColorFinish
                        WorkOrderDescription = WorkOrderDescription & ManufacOpening & " Exterior, "
                        Dim FrameColorInt As String = GetSpeciesFinishColorDescription(CType(OriginalCommon.Windows(0), WeltaRia.Window), "Frame", "Interior", True).DW_ColorFinish
                        WorkOrderDescription = WorkOrderDescription & FrameColorInt & " Interior, "
                    End If

                    Dim MullOrientation = ""
                    Dim MullConnectionType = ""
                    Dim MullWidthOption = ""
                    Dim MullLength = ""
                    Dim VisualIndicator As String = ""

                    ' Every grandchild of each top-level node whose name contains Mull overwrites
                    ' all five values. The last grandchild scanned therefore supplies them,
                    ' including empty ones.
                    For Each tempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If tempTempMultilevelBom.Name.Contains("Mull") Then
                            For Each tempTempTempMultilevelBom As MultilevelBom In tempTempMultilevelBom
                                MullOrientation = GetInstructionValues(tempTempTempMultilevelBom.Instructions("Mull Orientation"))
                                MullConnectionType = GetInstructionValues(tempTempTempMultilevelBom.Instructions("Mull Connection Type"))
                                MullWidthOption = GetInstructionValues(tempTempTempMultilevelBom.Instructions("Mull Width Option"))
                                MullLength = GetInstructionValues(tempTempTempMultilevelBom.Instructions("Mull Length (Fractional Inches)"))
                                VisualIndicator = GetInstructionValues(tempTempTempMultilevelBom.Instructions("Mull Visual Indicator"))
                            Next
                        End If
                    Next

                    If MullOrientation.Length > 0 Then WorkOrderDescription = WorkOrderDescription & MullOrientation & ", "
                    If MullConnectionType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & MullConnectionType & ", "
                    If MullWidthOption.Length > 0 Then WorkOrderDescription = WorkOrderDescription & MullWidthOption & ", "
                    If MullLength.Length > 0 Then WorkOrderDescription = WorkOrderDescription & MullLength & ", "
                    If VisualIndicator.Length > 0 Then WorkOrderDescription = WorkOrderDescription & VisualIndicator & ", "
                ' Both types rebuild the description from each "Mull " node found under a matching
                ' top-level node. Each such node replaces the text, so the last one decides it.
                Case "Field Mull Wood/Metal", "Mull Kit"

                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name.StartsWith("Field Mull Wood/Metal") Or (TempTempMultilevelBom.Name = "Mull Components" And WorkOrderTypeFromDimensionSheet = "Mull Kit") Then

                            For Each TempTempTempMultilevelBom As MultilevelBom In TempTempMultilevelBom
                                If TempTempTempMultilevelBom.Name.StartsWith("Mull ") Then
                                    ' Replace swaps every occurrence, so "Mull Vertical" becomes
                                    ' "Mull Kit Vertical". A " - " and the visual indicator
                                    ' follow.
                                    WorkOrderDescription = TempTempTempMultilevelBom.Name.Replace("Mull ", "Mull Kit ")
                                    WorkOrderDescription &= " - " & GetInstructionValues(TempTempTempMultilevelBom.Instructions("Mull Visual Indicator"))
                                    For Each mullComponents As MultilevelBom In TempTempTempMultilevelBom
                                        ' Interior mull casing lists its own name, then a color
                                        ' and species pair for each of its parts.
                                        If mullComponents.Name = "Interior Mull Casing" Then
                                            WorkOrderDescription &= ", " & mullComponents.Name
                                            For Each part As MultilevelBomPart In mullComponents.Parts
                                                WorkOrderDescription &= ", " & GetInstructionValues(part.Instructions("Color"))
                                                WorkOrderDescription &= " " & GetInstructionValues(part.Instructions("Species"))
                                            Next
                                        End If
                                    Next
                                    For Each ExteriorMullCovers As MultilevelBom In TempTempTempMultilevelBom
                                        ' Exterior covers and splices list their name, then a
                                        ' color and finish pair for each part.
                                        If ExteriorMullCovers.Name.StartsWith("Mull Cover Exterior") Or ExteriorMullCovers.Name.StartsWith("Mullion Splice") Then
                                            WorkOrderDescription &= ", " & ExteriorMullCovers.Name
                                            For Each part As MultilevelBomPart In ExteriorMullCovers.Parts
                                                Dim foundtheMillPart As Boolean = False

                                                ' A part flagged as the mill part for a painted
                                                ' part, and colored Mill, is left out when the same
                                                ' group holds an aluminum extrusion part with
                                                ' another color. The painted color is then shown
                                                ' instead of the mill one.
                                                If GetInstructionValues(part.Instructions("BOM_MillPartForPaintedPart")) = "True" And GetInstructionValues(part.Instructions("Color")) = "Mill" Then
                                                    For Each TempPart As MultilevelBomPart In ExteriorMullCovers.Parts
                                                        If GetInstructionValues(TempPart.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(TempPart.Instructions("Color")) <> "Mill" Then
                                                            foundtheMillPart = True
                                                        End If
                                                    Next
                                                End If


                                                If foundtheMillPart = False Then
                                                    WorkOrderDescription &= ", " & GetInstructionValues(part.Instructions("Color"))
                                                    WorkOrderDescription &= " " & GetInstructionValues(part.Instructions("Finish Type"))
                                                End If
                                            Next

                                        End If
                                    Next

                                End If
                            Next

                        End If

                    Next
                ' Steel field mulls rebuild the description from each "Mull " node, with fixed
                ' steel wording and values appended without empty checks. The last such node
                ' decides the text.
                Case "Field Mull Steel"
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name.StartsWith("Field Mull Steel") Then
                            For Each TempTempTempMultilevelBom As MultilevelBom In TempTempMultilevelBom
                                If TempTempTempMultilevelBom.Name.StartsWith("Mull ") Then
                                    WorkOrderDescription = TempTempTempMultilevelBom.Name.Replace("Mull ", "Mull ")
                                    WorkOrderDescription &= " - Steel Stiffner"
                                    WorkOrderDescription &= " - " & GetInstructionValues(TempTempTempMultilevelBom.Instructions("Mull Visual Indicator"))
                                    WorkOrderDescription &= ", " & GetInstructionValues(TempTempTempMultilevelBom.Instructions("Mull Orientation"))
                                    WorkOrderDescription &= ", " & GetInstructionValues(TempTempTempMultilevelBom.Instructions("Mull Width Option"))
                                    WorkOrderDescription &= ", " & GetInstructionValues(TempTempTempMultilevelBom.Instructions("Mull Length (Fractional Inches)")) & " Length"
                                End If
                            Next
                        End If
                    Next

                ' Hardware text starts with "Mull " and lists each mull node's name with "Mull "
                ' replaced by a space. It then adds " - " and the distinct part types.
                Case "Field Mull Hardware"

                    WorkOrderDescription = "Mull "
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name.StartsWith("Field Mull Hardware") Then
                            For Each TempTempTempMultilevelBom As MultilevelBom In TempTempMultilevelBom
                                If TempTempTempMultilevelBom.Name.StartsWith("Mull ") Then
                                    WorkOrderDescription = WorkOrderDescription & TempTempTempMultilevelBom.Name.Replace("Mull ", " ") & ", "
                                End If
                            Next TempTempTempMultilevelBom
                            WorkOrderDescription &= " - "
                            For Each TempTempTempMultilevelBom As MultilevelBom In TempTempMultilevelBom
                                If TempTempTempMultilevelBom.Name.StartsWith("Mull ") Then
                                    For Each TempTempTempTempMultilevelBom As MultilevelBomPart In TempTempTempMultilevelBom.Parts
                                        Dim PartType As String = GetInstructionValues(TempTempTempTempMultilevelBom.Instructions("Part Type"))
                                        ' Repeats are detected with Contains on the whole
                                        ' description. A part type already present anywhere in the
                                        ' text, even inside a longer word, is not added again.
                                        If WorkOrderDescription.Contains(PartType) = False Then WorkOrderDescription = WorkOrderDescription & PartType & ", "
                                    Next
                                End If
                            Next TempTempTempMultilevelBom
                        End If
                    Next TempTempMultilevelBom

                ' Accessory hardware lists the distinct part types from the three named accessory
                ' groups, skipping repeats with the same Contains test.
                Case "Accessories Hardware"
                    WorkOrderDescription = "Accessories Hardware - "
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        Select Case TempTempMultilevelBom.Name
                            Case "Jamb Accessories", "Exterior Casing Accessories", "Frame Accessories"
                                For Each TempTempTempTempMultilevelBom As MultilevelBomPart In TempTempMultilevelBom.Parts
                                    Dim PartType As String = GetInstructionValues(TempTempTempTempMultilevelBom.Instructions("Part Type"))
                                    If WorkOrderDescription.Contains(PartType) = False Then WorkOrderDescription = WorkOrderDescription & PartType & ", "
                                Next
                        End Select
                    Next TempTempMultilevelBom

                ' Screen types read from the first top-level node whose name contains Screen. The
                ' root node's children are searched only when no such node exists.
                Case "Screen", "Screen Only", "Screen with Astragal", "Screen 2"
                    Dim ScreenProduct = ""
                    Dim ScreenOSM = ""
                    Dim ScreenFinish = ""
                    Dim ScreenMesh = ""
                    Dim ScreenReverseOperation = ""
                    Dim ScreenModel = ""
                    ' bScreenInfoNotFound is set True once a screen node has been read, so the
                    ' second search runs only when the first one found nothing.
                    Dim bScreenInfoNotFound = False
                    Dim ScreeninExtension = ""

                    For Each tempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If tempTempMultilevelBom.Name.Contains("Screen") Then
                            ScreenProduct = GetInstructionValues(tempTempMultilevelBom.Instructions("Product Type"))
                            ' In the first search the model test reads the root node's Model. The
                            ' second search reads the screen node's own Model and handles only the
                            ' wood model.
                            If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Wood" Then
                                If ScreenProduct.StartsWith("Ultra Series") Then ScreenProduct = "Complementary Forgent - Wood" & ScreenProduct.Replace("Ultra Series", "")
                            ElseIf GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Glastra" Then
                                If ScreenProduct.StartsWith("Teutonic Series") Then ScreenProduct = "Complementary Forgent - Glastra" & ScreenProduct.Replace("Teutonic Series", "")
                            End If


                            ScreenOSM = GetInstructionValues(tempTempMultilevelBom.Instructions("Screen OSM"))
                            ScreeninExtension = GetInstructionValues(tempTempMultilevelBom.Instructions("Screen"))
                            OverallSize = ScreenOSM
                            ScreenFinish = GetInstructionValues(tempTempMultilevelBom.Instructions("DW_ColorFinish"))
                            ScreenMesh = GetInstructionValues(tempTempMultilevelBom.Instructions("Mesh Type"))
                            ScreenReverseOperation = GetInstructionValues(tempTempMultilevelBom.Instructions("Reverse Operation"))
                            ScreenModel = GetInstructionValues(tempTempMultilevelBom.Instructions("Model"))
                            bScreenInfoNotFound = True
                            Exit For
                        End If
                    Next
                    If bScreenInfoNotFound = False And Not tempMultilevelBom Is Nothing Then
                        For Each tempTempMultilevelBom1 As MultilevelBom In CType(tempMultilevelBom, MultilevelBom)
                            If tempTempMultilevelBom1.Name.Contains("Screen") Then
                                ScreenProduct = GetInstructionValues(tempTempMultilevelBom1.Instructions("Product Type"))
                                If GetInstructionValues(tempTempMultilevelBom1.Instructions("Model")) = "Complementary Forgent - Wood" AndAlso ScreenProduct.StartsWith("Ultra Series") Then ScreenProduct = "Complementary Forgent - Wood" & ScreenProduct.Replace("Ultra Series", "")
                                ScreenOSM = GetInstructionValues(tempTempMultilevelBom1.Instructions("Screen OSM"))
                                OverallSize = ScreenOSM
                                ScreenFinish = GetInstructionValues(tempTempMultilevelBom1.Instructions("DW_ColorFinish"))
                                ScreenMesh = GetInstructionValues(tempTempMultilevelBom1.Instructions("Mesh Type"))
                                ScreenReverseOperation = GetInstructionValues(tempTempMultilevelBom1.Instructions("Reverse Operation"))
                                ScreenModel = GetInstructionValues(tempTempMultilevelBom1.Instructions("Model"))
                                ScreeninExtension = GetInstructionValues(tempTempMultilevelBom1.Instructions("Screen"))
                                bScreenInfoNotFound = True
                                Exit For
                            End If
                        Next

                        ' The factory-install note is added only when the fallback search ran.
                        Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                        If FactoryInstall = "Yes" Then WorkOrderDescription &= "Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))
                    End If

                    'ScreenWrongWayDescription
                    If ScreeninExtension.Contains("Wrap Screen") Then
                        WorkOrderDescription &= ScreeninExtension & ", "
                    End If

                    Dim ScreenColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Screen Color"))
                    ' Push-out models with a swinging screen add the insert color, which is read
                    ' from the root node.
                    If (ScreenModel = "Push Out" Or ScreenModel = "EP Push Out") And ScreeninExtension = "Swinging Screen" Then
                        WorkOrderDescription &= ScreeninExtension & ", " & ScreenColor & " Screen Insert, "
                    End If

                    If ScreenProduct.Length > 0 Then WorkOrderDescription &= ScreenProduct & ", "
                    ' For the three listed products and the listed model, the size is labelled an
                    ' inside measurement. Every other screen is labelled with an outside
                    ' measurement.
                    If ScreenProduct = "Latitude Series-Double Hung" _
                    Or ScreenProduct = "Latitude Series-Double Slider" _
                    Or ScreenProduct = "Latitude Series-Triple Slider" _
                    Or ScreenModel = "Glastra" Then
                        If ScreenOSM.Length > 0 Then WorkOrderDescription &= "Screen Inside Measurement: " & ScreenOSM & ", "
                    Else
                        If ScreenOSM.Length > 0 Then WorkOrderDescription &= "Screen Outside Measurement: " & ScreenOSM & ", "
                    End If

                    If ScreenFinish.Length > 0 Then WorkOrderDescription &= ScreenFinish & ", "
                    If ScreenMesh.Length > 0 Then WorkOrderDescription &= ScreenMesh & ", "
                    ' For the listed single slider, Reverse Operation sets the order of the active
                    ' and fixed halves. Any other answer adds nothing.
                    If ScreenProduct = "Latitude Series-Single Slider" Then
                        If ScreenReverseOperation = "No" Then
                            WorkOrderDescription = WorkOrderDescription & "Active - Fixed, "
                        ElseIf ScreenReverseOperation = "Yes" Then
                            WorkOrderDescription = WorkOrderDescription & "Fixed - Active, "
                        End If
                    End If

                Case "Jambs", "Casing Stops"
                    ' Component part kits replace the description with the type plus " Only,", for
                    ' example "Jambs Only,". The product and sizes are then appended right after
                    ' that comma.
                    Dim bComponentPartKit As Boolean = (GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Unit Type")).StartsWith("Component Part Kit"))
                    If bComponentPartKit = True Then WorkOrderDescription = WorkOrderTypeFromDimensionSheet & " Only,"

                    ' OverallSize takes the fractional cut length of parts in the extension jamb,
                    ' loose jamb or loose casing stop groups and their subgroups. Parts are
                    ' visited in order, and each part that passes the test overwrites it, so the
                    ' last one decides. The trailing ", " is removed before the value is stored.
                    Dim CutDimension As Single = 0.0
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name = "Extension Jambs" Or _
                           TempTempMultilevelBom.Name = "Loose Jambs" Or _
                           TempTempMultilevelBom.Name = "Loose Casing Stops" Then
                            For Each tempPartJamb As MultilevelBomPart In TempTempMultilevelBom.Parts
                                If GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")).Length > 0 AndAlso _
                                GetInstructionValues_Numeric(tempPartJamb.Instructions("Cut Length")) >= CutDimension Then
                                    OverallSize = GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")) & ", "
                                End If
                            Next

                            For Each tempGroupJamb As MultilevelBom In TempTempMultilevelBom
                                For Each tempPartJamb As MultilevelBomPart In tempGroupJamb.Parts
                                    If GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")).Length > 0 AndAlso _
                                    GetInstructionValues_Numeric(tempPartJamb.Instructions("Cut Length")) >= CutDimension Then
                                        OverallSize = GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")) & ", "
                                    End If
                                Next
                            Next
                        End If
                    Next

                    Dim WindowProduct = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Product Type"))
                    If GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Model")) = "Complementary Forgent - Wood" AndAlso WindowProduct.StartsWith("Ultra Series") Then
                        WindowProduct = "Complementary Forgent - Wood" & WindowProduct.Replace("Ultra Series", "")
                    End If
                    If WindowProduct.Length > 0 Then WorkOrderDescription &= WindowProduct & ", "

                    Dim FrapJambWidth As String = GetInstructionValues(tempMultilevelBom.Instructions("Overall Frame Width (Fractional Inches)"))
                    Dim FrapJambHeight As String = GetInstructionValues(tempMultilevelBom.Instructions("Overall Frame Height (Fractional Inches)"))
                    Dim JambDepth As String = GetInstructionValues(tempMultilevelBom.Instructions("Overall Jamb Depth (Fractional Inches)"))

                    ' Frame size and jamb depth are always added, even when their instructions are
                    ' empty.
                    WorkOrderDescription = WorkOrderDescription & ("Overall Frame Size: " & FrapJambWidth & " X " & FrapJambHeight & " Jamb Size: " & JambDepth & ", ")

                    If Not tempMultilevelBom Is Nothing Then
                        Dim tempString As String = ""
                        If tempString.Length = 0 Then
                            Dim InteriorFrameColor As String = ""
                            Dim InteriorFrameFinish As String = ""
                            Dim WoodSpeciesType As String = ""

                            ' Non-vinyl units show interior frame finish and color, falling back
                            ' to the extension jamb values. Vinyl units show species, finish and
                            ' color taken from extension jamb instructions.
                            If Not CC_IsVinyl(CType(OriginalCommon.Windows(0), WeltaRia.Window)) Then
                                InteriorFrameColor = GetInstructionValues(tempMultilevelBom.Instructions("Interior Frame Color"))
                                InteriorFrameFinish = GetInstructionValues(tempMultilevelBom.Instructions("Interior Frame Finish"))
                                If InteriorFrameColor = "" Then InteriorFrameColor = GetInstructionValues(tempMultilevelBom.Instructions("Extension Jamb Color"))
                                If InteriorFrameFinish = "" Then InteriorFrameFinish = GetInstructionValues(tempMultilevelBom.Instructions("Extension Jamb Finish"))
                                If InteriorFrameFinish <> "" Then tempString = InteriorFrameFinish
                                If InteriorFrameColor <> "" Then tempString = tempString & " " & InteriorFrameColor
                                If tempString.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (tempString & " Interior, ")
                            Else
                                ' The vinyl path picks either the casing stop set or the plain
                                ' extension jamb set for each top-level node. Each node overwrites
                                ' the values, so the last top-level node decides which set is
                                ' used.
                                For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                                    If TempTempMultilevelBom.Name = "Loose Casing Stops" Then
                                        WoodSpeciesType = GetInstructionValues(tempMultilevelBom.Instructions("Extension Jamb/Casing Stops Species"))
                                        InteriorFrameFinish = GetInstructionValues(tempMultilevelBom.Instructions("Extension Jamb/Casing Stops Finish"))
                                        InteriorFrameColor = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Extension Jamb/Casing Stops Color"))
                                    Else
                                        WoodSpeciesType = GetInstructionValues(tempMultilevelBom.Instructions("Extension Jamb Species"))
                                        InteriorFrameFinish = GetInstructionValues(tempMultilevelBom.Instructions("Extension Jamb Finish"))
                                        InteriorFrameColor = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Extension Jamb Color"))
                                    End If
                                Next

                                ' The pieces are joined with spaces, so species "Pine", finish
                                ' "Primed" and color "White" give "Pine Primed White, ".
                                If WoodSpeciesType <> "" Then tempString = WoodSpeciesType
                                If InteriorFrameFinish <> "" Then tempString = tempString & " " & InteriorFrameFinish
                                If InteriorFrameColor <> "" Then tempString = tempString & " " & InteriorFrameColor
                                If tempString.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (tempString & ", ")
                            End If

                        End If
                    End If


                    Dim WhichPiece As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Piece"))
                    If WhichPiece.Length > 0 Then WorkOrderDescription &= "Which Piece: " & WhichPiece & ", "

                ' Exterior casing takes profile, color and finish from the first casing part that
                ' has a Profile instruction, then adds placement, sizes and color.
                Case "Exterior Casing/Accessories"
                    Dim ExteriorCasingPro As String = ""
                    Dim ExteriorCasingColor As String = ""
                    Dim ExteriorCasingFinish As String = ""
                    Dim WhichPiece As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Piece"))
                    Dim bComponentPartKit As Boolean = (GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Unit Type")).StartsWith("Component Part Kit"))
                    If bComponentPartKit = True Then WorkOrderDescription = WorkOrderTypeFromDimensionSheet & " Only,"

                    ' Same last-match cut length rule as the jamb branch, applied to groups whose
                    ' names contain Exterior Casing/Accessories.
                    Dim CutDimension As Single = 0.0
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name.Contains("Exterior Casing/Accessories") Then
                            For Each tempPartJamb As MultilevelBomPart In TempTempMultilevelBom.Parts
                                If GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")).Length > 0 AndAlso _
                                GetInstructionValues_Numeric(tempPartJamb.Instructions("Cut Length")) >= CutDimension Then
                                    OverallSize = GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")) & ", "
                                End If
                            Next

                            For Each tempGroupJamb As MultilevelBom In TempTempMultilevelBom
                                For Each tempPartJamb As MultilevelBomPart In tempGroupJamb.Parts
                                    If GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")).Length > 0 AndAlso _
                                    GetInstructionValues_Numeric(tempPartJamb.Instructions("Cut Length")) >= CutDimension Then
                                        OverallSize = GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")) & ", "
                                    End If
                                Next
                            Next
                        End If
                    Next


                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name.Contains("Exterior Casing/Accessories") Then
                            For Each TempTempTempMultilevelBom As MultilevelBom In TempTempMultilevelBom
                                ' Subgroups for exterior casing or back band are searched first,
                                ' and the first part with a Profile wins. When WhichPiece is Sill,
                                ' only parts whose description mentions Sill qualify.
                                If TempTempTempMultilevelBom.Name.Contains("Exterior Casing") Or TempTempTempMultilevelBom.Name.Contains("Back Band") Then
                                    For Each TempPart As MultilevelBomPart In TempTempTempMultilevelBom.Parts
                                        If Not TempPart.Instructions("Profile") Is Nothing AndAlso _
                                           Not (WhichPiece = "Sill" And TempPart.Description.Contains("Sill") = False) Then
                                            ExteriorCasingPro = TempPart.Instructions("Profile").Value
                                            If Not TempPart.Instructions("Color") Is Nothing Then
                                                ' Color prefers the part's Color instruction, then
                                                ' its Exterior Color.
                                                ExteriorCasingColor = TempPart.Instructions("Color").Value
                                            ElseIf Not TempPart.Instructions("Exterior Color") Is Nothing Then
                                                ExteriorCasingColor = TempPart.Instructions("Exterior Color").Value
                                            End If
                                            If Not TempPart.Instructions("Finish Type") Is Nothing Then
                                                ExteriorCasingFinish = TempPart.Instructions("Finish Type").Value
                                            ElseIf Not TempTempMultilevelBom.Instructions("Finish Type") Is Nothing Then
                                                ExteriorCasingFinish = TempTempMultilevelBom.Instructions("Finish Type").Value
                                            End If
                                            Exit For
                                        End If
                                    Next

                                End If
                                ' Stops scanning subgroups once a profile has been found.
                                If ExteriorCasingPro <> "" Then Exit For
                            Next
                            ' If no subgroup gave a profile, the top-level group's own parts are
                            ' tried. Here the finish fallback is the exterior coating color with "
                            ' Coated" added.
                            If ExteriorCasingPro = "" Then
                                For Each TempPart As MultilevelBomPart In TempTempMultilevelBom.Parts
                                    If Not TempPart.Instructions("Profile") Is Nothing AndAlso _
                                       Not (WhichPiece = "Sill" And TempPart.Description.Contains("Sill") = False) Then
                                        ExteriorCasingPro = TempPart.Instructions("Profile").Value
                                        If Not TempPart.Instructions("Color") Is Nothing Then
                                            ExteriorCasingColor = TempPart.Instructions("Color").Value
                                        ElseIf Not TempPart.Instructions("Exterior Color") Is Nothing Then
                                            ExteriorCasingColor = TempPart.Instructions("Exterior Color").Value
                                        End If
                                        If Not TempPart.Instructions("Finish Type") Is Nothing Then
                                            ExteriorCasingFinish = TempPart.Instructions("Finish Type").Value
                                        ElseIf Not TempPart.Instructions("Exterior Coating Color") Is Nothing Then
                                            ExteriorCasingFinish = TempPart.Instructions("Exterior Coating Color").Value & " Coated"
                                        End If
                                        Exit For
                                    End If
                                Next
                            End If


                        End If
                        ' A profile found in one top-level group ends the scan, so later groups
                        ' cannot replace it.
                        If ExteriorCasingPro <> "" Then Exit For
                    Next TempTempMultilevelBom

                    If ExteriorCasingPro.Length > 0 Then WorkOrderDescription &= ExteriorCasingPro & ", "
                    Dim ExteriorCasingPlacement As String = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0).ParentWrapping, _
                        "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                    Dim SillNosing As String = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0).ParentWrapping, _
                         "Casing-Jambs-Trim", "Sill Nosing", True, "")

                    ' Sill pieces show the sill nosing answer, or the placement when nosing is
                    ' empty. Every other piece shows the placement when there is one.
                    If (WhichPiece <> "Sill") Then
                        If ExteriorCasingPlacement.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ExteriorCasingPlacement & ", "
                    ElseIf WhichPiece = "Sill" Then
                        If SillNosing.Length > 0 Then WorkOrderDescription = WorkOrderDescription & SillNosing & ", " Else WorkOrderDescription = WorkOrderDescription & ExteriorCasingPlacement & ", "
                    End If

                    Dim CasingDimensionWidth = GetInstructionValues(tempMultilevelBom.Instructions("Overall Frame Width (Fractional Inches)"))
                    Dim CasingDimensionHeight = GetInstructionValues(tempMultilevelBom.Instructions("Overall Frame Height (Fractional Inches)"))
                    WorkOrderDescription = WorkOrderDescription & ("Overall Frame Size: " & CasingDimensionWidth & " X " & CasingDimensionHeight & ", ")

                    If Not tempMultilevelBom Is Nothing Then
                        ' When the root node has no color instruction, the casing part's color and
                        ' finish are joined with a hyphen, for example "White-Painted".
                        Dim FrameColorExt As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_ColorFinish_Exterior_Frame"))
                        If FrameColorExt.Length = 0 Then
                            If ExteriorCasingColor <> "" Then FrameColorExt = ExteriorCasingColor
                            If ExteriorCasingFinish <> "" Then FrameColorExt = FrameColorExt & "-" & ExteriorCasingFinish
                        End If
                        If FrameColorExt.Length > 0 Then WorkOrderDescription &= FrameColorExt & " Exterior, "
                    End If

                    Dim CasingPlacement As String = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0).ParentWrapping, _
                        "Casing-Jambs-Trim", "Casing Placement", True, "")
                    ' Casing placement is shown only when no piece is named. A named piece is
                    ' shown instead.
                    If CasingPlacement <> "" And WhichPiece = "" Then
                        WorkOrderDescription = WorkOrderDescription & (CasingPlacement & ", ")
                    ElseIf WhichPiece.Length > 0 Then
                        WorkOrderDescription = WorkOrderDescription & ("Which Piece: " & WhichPiece & ", ")
                    End If

                Case "Sill Parts"
                    ' Sill Parts lists profile and description for every part that has a Profile.
                    ' The parts come from the subgroups of top-level nodes named exactly "Sill
                    ' Parts".
                    WorkOrderDescription = "Sill Parts: "
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name = "Sill Parts" Then
                            For Each TempTempTempMultilevelBom As MultilevelBom In TempTempMultilevelBom
                                For Each TempPart As MultilevelBomPart In TempTempTempMultilevelBom.Parts
                                    If Not TempPart.Instructions("Profile") Is Nothing Then
                                        WorkOrderDescription = WorkOrderDescription & TempPart.Instructions("Profile").Value & " " & TempPart.Description & ", "
                                    End If
                                Next
                            Next
                        End If
                    Next

                Case "Interior Casing/Accessories"
                    Dim InteriorCasingPlacement As String = ""
                    Dim bComponentPartKit As Boolean = (GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Unit Type")).StartsWith("Component Part Kit"))
                    ' Component part kits start from "Interior Casing/Accessories Only," as in the
                    ' jamb branch.
                    If bComponentPartKit = True Then WorkOrderDescription = WorkOrderTypeFromDimensionSheet & " Only,"

                    InteriorCasingPlacement = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0).ParentWrapping, _
                            "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
                    If InteriorCasingPlacement.Length > 0 Then WorkOrderDescription = WorkOrderDescription & InteriorCasingPlacement & ", "

                    Dim CasingDimensionWidth = GetInstructionValues(tempMultilevelBom.Instructions("Overall Frame Width (Fractional Inches)"))
                    Dim CasingDimensionHeight = GetInstructionValues(tempMultilevelBom.Instructions("Overall Frame Height (Fractional Inches)"))
                    ' Here the sizes are labelled Overall Box Size, unlike the jamb and exterior
                    ' casing branches.
                    WorkOrderDescription = WorkOrderDescription & "Overall Box Size: " & CasingDimensionWidth & " X " & CasingDimensionHeight & ", "

                    ' Same last-match cut length rule, applied to groups named for interior
                    ' casing.
                    Dim CutDimension As Single = 0.0
                    For Each TempTempMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                        If TempTempMultilevelBom.Name.Contains("Interior Casing/Accessories") Then
                            For Each tempPartJamb As MultilevelBomPart In TempTempMultilevelBom.Parts
                                If GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")).Length > 0 AndAlso _
                                GetInstructionValues_Numeric(tempPartJamb.Instructions("Cut Length")) >= CutDimension Then
                                    OverallSize = GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")) & ", "
                                End If
                            Next

                            For Each tempGroupJamb As MultilevelBom In TempTempMultilevelBom
                                For Each tempPartJamb As MultilevelBomPart In tempGroupJamb.Parts
                                    If GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")).Length > 0 AndAlso _
                                    GetInstructionValues_Numeric(tempPartJamb.Instructions("Cut Length")) >= CutDimension Then
                                        OverallSize = GetInstructionValues(tempPartJamb.Instructions("Cut Length (Fractional Inches)")) & ", "
                                    End If
                                Next
                            Next
                        End If
                    Next

                    Dim InteriorCasingColor As String = ""
                    Dim tempString As String = ""
                    If tempString.Length = 0 Then
                        Dim InteriorCasingFinish As String = ""
                        Dim WoodSpeciesType As String = ""

                        ' Non-vinyl units show finish then color with an Interior label. Vinyl
                        ' units show species, finish and color without that label.
                        If Not CC_IsVinyl(CType(OriginalCommon.Windows(0), WeltaRia.Window)) Then
                            InteriorCasingColor = GetInstructionValues(tempMultilevelBom.Instructions("Interior Casing/Accessories Color"))
                            InteriorCasingFinish = GetInstructionValues(tempMultilevelBom.Instructions("Interior Casing/Accessories Finish"))
                            If InteriorCasingFinish <> "" Then tempString = InteriorCasingFinish
                            If InteriorCasingColor <> "" Then tempString = tempString & " " & InteriorCasingColor
                            If tempString.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (tempString & " Interior, ")
                        Else
                            WoodSpeciesType = GetInstructionValues(tempMultilevelBom.Instructions("Interior Casing/Accessories Species"))
                            InteriorCasingFinish = GetInstructionValues(tempMultilevelBom.Instructions("Interior Casing/Accessories Finish"))
                            InteriorCasingColor = GetInstructionValues(tempMultilevelBom.Instructions("Interior Casing/Accessories Color"))

                            If WoodSpeciesType <> "" Then tempString = WoodSpeciesType
                            If InteriorCasingFinish <> "" Then tempString = tempString & " " & InteriorCasingFinish
                            If InteriorCasingColor <> "" Then tempString = tempString & " " & InteriorCasingColor
                            If tempString.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (tempString & ", ")
                        End If

                    End If

                    ' The placement variable is reused for the Casing Placement question, which is
                    ' added after the colors.
                    InteriorCasingPlacement = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0).ParentWrapping, _
                        "Casing-Jambs-Trim", "Casing Placement", True, "")
                    If InteriorCasingPlacement <> "" Then WorkOrderDescription = WorkOrderDescription & (InteriorCasingPlacement & ", ")

                    Dim WhichPieceIC As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Piece"))
                    If WhichPieceIC.Length > 0 Then WorkOrderDescription &= "Which Piece: " & WhichPieceIC & ", "

                Case "Other Milenix Item"
                    Dim strItemDescription As String
                    Dim strItemWidth As String
                    Dim strItemHeight As String

                    Dim strItemUnitOfMeasure As String

                    Dim Part2ndCat As String
                    ' Common.Category2 replaces the description when it has text; otherwise the
                    ' default "type, " text stays.
                    Part2ndCat = Common.Category2

                    If Part2ndCat.Length > 0 Then WorkOrderDescription = Part2ndCat

                    strItemDescription = GetInstructionValues(tempMultilevelBom.Instructions("Item Description"))
                    If strItemDescription.Length > 0 Then WorkOrderDescription &= (strItemDescription & ", ")

                    strItemUnitOfMeasure = GetInstructionValues(tempMultilevelBom.Instructions("Unit of Measure"))
                    ' The unit of measure, width and height read as one segment, so "Each", 12 and
                    ' 24 give "Each: 12 X 24, ".
                    If strItemUnitOfMeasure.Length > 0 Then WorkOrderDescription &= strItemUnitOfMeasure

                    strItemWidth = GetInstructionValues(tempMultilevelBom.Instructions("Item Width"))
                    If strItemWidth.Length > 0 Then
                        WorkOrderDescription &= (": " & strItemWidth)
                    End If
                    strItemHeight = GetInstructionValues(tempMultilevelBom.Instructions("Item Height"))

                    If strItemHeight.Length > 0 Then
                        WorkOrderDescription &= (" X " & strItemHeight & ", ")
                    End If

                    '***************************************************************************************************************************************
                Case "Other Milenix Part"
                    Dim strPartNumberId As String
                    Dim strPartDescription As String
                    Dim strPartQuantity As String

                    Dim Part2ndCat As String

                    ' Miscellaneous parts use the same category rule, then add part number,
                    ' description and quantity.
                    Part2ndCat = Common.Category2

                    If Part2ndCat.Length > 0 Then WorkOrderDescription = Part2ndCat

                    strPartNumberId = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    strPartDescription = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    strPartQuantity = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                    '***************************************************************************************************************************************
                Case "Wood Part"
                    'BEGIN Fix for Mantis 4809
                    If Not WorkOrderDescription.EndsWith(", ") Then WorkOrderDescription &= ", "
                    ' Wood parts keep the type prefix and add category, location, profile, piece,
                    ' species, finish, color and quantity in that order. Each is added only when
                    ' present.
                    Dim Part2ndCat As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Category"))
                    If Part2ndCat.Length > 0 Then WorkOrderDescription = WorkOrderDescription & Part2ndCat & ", "

                    Dim Location = GetInstructionValues(tempMultilevelBom.Instructions("Location"))
                    If Location.Length > 0 Then WorkOrderDescription &= Location & ", "

                    Dim PartProfile As String = GetInstructionValues(tempMultilevelBom.Instructions("Component Profile"))
                    If PartProfile.Length > 0 Then WorkOrderDescription = WorkOrderDescription & PartProfile & ", "

                    Dim WhichPiece As String = GetInstructionValues(tempMultilevelBom.Instructions("Which Piece"))
                    If WhichPiece.Length > 0 Then WorkOrderDescription = WorkOrderDescription & WhichPiece & ", "

                    Dim PartSpecies As String = GetInstructionValues(tempMultilevelBom.Instructions("Species"))
                    If PartSpecies.Length > 0 Then WorkOrderDescription = WorkOrderDescription & PartSpecies & ", "

                    Dim PartFinish As String = GetInstructionValues(tempMultilevelBom.Instructions("Finish Type"))
                    If PartFinish.Length > 0 Then WorkOrderDescription = WorkOrderDescription & PartFinish & ", "

                    Dim PartColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If PartColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & PartColor & ", "

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")
                    'END Fix for Mantis 4809

                Case "Evo Operator Kit Hardware", "Evo Operator Kit Wood Covers"
                    ' These types are described by the type alone, with no separator and no
                    ' further instructions.
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet
                    Exit Select 'Will be taken care of after the SC layout is changed

                Case "Aluminum Extrusion", "Vinyl Extrusion"
                    ' Extrusions rebuild the description from the type, then add profile, color,
                    ' finish, radius, length and quantity.
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "

                    Dim ExtrusionProfile As String = GetInstructionValues(tempMultilevelBom.Instructions("Component Profile"))
                    If ExtrusionProfile.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ExtrusionProfile & ", "

                    Dim ExtrusionColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If ExtrusionColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ExtrusionColor & ", "

                    Dim ExtrusionFinish As String = GetInstructionValues(tempMultilevelBom.Instructions("Finish Type"))
                    If ExtrusionFinish.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ExtrusionFinish & ", "

                    Dim ExtrusionRadiusDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Radius Description"))
                    If ExtrusionRadiusDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & "Radius: " & ExtrusionRadiusDescription & ", "

                    ' Cut length is preferred. The plain Length instruction is used only when the
                    ' cut length is empty.
                    Dim ExtrusionCutLength As String = GetInstructionValues(tempMultilevelBom.Instructions("Cut Length (Fractional Inches)"))
                    If ExtrusionCutLength.Length > 0 Then
                        WorkOrderDescription = WorkOrderDescription & ExtrusionCutLength & ", "
                    Else
                        ExtrusionCutLength = GetInstructionValues(tempMultilevelBom.Instructions("Length (Fractional Inches)"))
                        If ExtrusionCutLength.Length > 0 Then
                            WorkOrderDescription = WorkOrderDescription & ExtrusionCutLength & ", "
                        End If
                    End If


                    Dim ExtrusionQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If ExtrusionQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & "Quantity: " & ExtrusionQuantity & ", "

                Case "Door Handle Sets"
                    'Work order descriptions for operating/locking door hardware
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
                    ' Door handle sets add each non-empty hardware attribute in a fixed order.
                    ' Only the escutcheon plate gets a descriptive suffix.
                    Dim HdwSeries As String = GetInstructionValues(tempMultilevelBom.Instructions("Series"))
                    If HdwSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwSeries & ", "

                    Dim HdwUnitOper As String = GetInstructionValues(tempMultilevelBom.Instructions("Unit Operation"))
                    If HdwUnitOper.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwUnitOper & ", "

                    Dim HdwType As String = GetInstructionValues(tempMultilevelBom.Instructions("Hardware Type"))
                    If HdwType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwType & ", "

                    Dim HdwActivePnl As String = GetInstructionValues(tempMultilevelBom.Instructions("Active Panel"))
                    If HdwActivePnl.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwActivePnl & ", "

                    Dim HdwThickness As String = GetInstructionValues(tempMultilevelBom.Instructions("Panel Thickness"))
                    If HdwThickness.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwThickness & ", "

                    Dim HdwPanlHing As String = GetInstructionValues(tempMultilevelBom.Instructions("Panel Hinging"))
                    If HdwPanlHing.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwPanlHing & ", "

                    Dim HdwHndlType As String = GetInstructionValues(tempMultilevelBom.Instructions("Door Handle Type"))
                    If HdwHndlType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwHndlType & ", "

                    Dim HdwEscPlate As String = GetInstructionValues(tempMultilevelBom.Instructions("Door Escutcheon Plate"))
                    If HdwEscPlate.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwEscPlate & " Escutcheon Plate, "

                    Dim HdwFinsColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If HdwFinsColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwFinsColor & ", "

                    Dim HdwKeyed As String = GetInstructionValues(tempMultilevelBom.Instructions("Keyed Alike"))
                    If HdwKeyed.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwKeyed & ", "

                    Dim HdwMaterial As String = GetInstructionValues(tempMultilevelBom.Instructions("Material"))
                    If HdwMaterial.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwMaterial & ", "

                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")


                Case "Door Hinges"
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
                    Dim HdwSeries As String = GetInstructionValues(tempMultilevelBom.Instructions("Series"))
                    If HdwSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwSeries & ", "

                    Dim HdwUnitOper As String = GetInstructionValues(tempMultilevelBom.Instructions("Unit Operation"))
                    If HdwUnitOper.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwUnitOper & ", "

                    Dim HdwType As String = GetInstructionValues(tempMultilevelBom.Instructions("Hardware Type"))
                    If HdwType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwType & ", "

                    Dim HdwHngType As String = GetInstructionValues(tempMultilevelBom.Instructions("Hinge Type"))
                    If HdwHngType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwHngType & ", "

                    Dim HdwFinsColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If HdwFinsColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwFinsColor & ", "

                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                    ' Complementary items are found among the parts of the root node's direct
                    ' children. Each one adds its part type, ID, description and quantity.
                    For Each TempTempMultilevelBom As MultilevelBom In tempMultilevelBom
                        For Each tempMullPartDoorHinges As MultilevelBomPart In TempTempMultilevelBom.Parts
                            Dim myPartTypeDoorHinges As String = GetInstructionValues(tempMullPartDoorHinges.Instructions("Part Type"))
                            If myPartTypeDoorHinges.StartsWith("Complementary Item") Then
                                WorkOrderDescription = WorkOrderDescription & myPartTypeDoorHinges & ": " & tempMullPartDoorHinges.ID & " " & tempMullPartDoorHinges.Description & ", Quantity: " & GetInstructionValues(tempMullPartDoorHinges.Instructions("Quantity")) & ", "
                            End If
                        Next tempMullPartDoorHinges
                    Next TempTempMultilevelBom


                Case "Door Locking Hardware"
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
                    Dim HdwSeries As String = GetInstructionValues(tempMultilevelBom.Instructions("Series"))
                    If HdwSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwSeries & ", "

                    Dim HdwUnitOper As String = GetInstructionValues(tempMultilevelBom.Instructions("Unit Operation"))
                    If HdwUnitOper.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwUnitOper & ", "

                    Dim HdwCompPart As String = GetInstructionValues(tempMultilevelBom.Instructions("Hardware Component Part"))
                    If HdwCompPart.Length > 0 Then
                        ' A component part of "Miscellaneous" is printed as "Miscellaneous Part".
                        ' Every other value is printed unchanged.
                        If HdwCompPart = "Miscellaneous" Then HdwCompPart = HdwCompPart & " Part"
                        WorkOrderDescription = WorkOrderDescription & HdwCompPart & ", "
                    End If

                    Dim HdwDrHdw As String = GetInstructionValues(tempMultilevelBom.Instructions("Door Hardware"))
                    If HdwDrHdw.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwDrHdw & ", "

                    Dim HdwIndiv As String = GetInstructionValues(tempMultilevelBom.Instructions("Individual Part"))
                    If HdwIndiv.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwIndiv & ", "

                    Dim HdwBackset As String = GetInstructionValues(tempMultilevelBom.Instructions("Backset"))
                    If HdwBackset.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwBackset & ", "

                    Dim HdwFinsColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If HdwFinsColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwFinsColor & ", "

                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                    For Each TempTempMultilevelBom As MultilevelBom In tempMultilevelBom
                        For Each tempMullPartDoorLocking As MultilevelBomPart In TempTempMultilevelBom.Parts
                            Dim myPartTypeDoorLocking As String = GetInstructionValues(tempMullPartDoorLocking.Instructions("Part Type"))
                            If myPartTypeDoorLocking.StartsWith("Complementary Item") Then
                                WorkOrderDescription = WorkOrderDescription & myPartTypeDoorLocking & ": " & tempMullPartDoorLocking.ID & " " & tempMullPartDoorLocking.Description & ", Quantity: " & GetInstructionValues(tempMullPartDoorLocking.Instructions("Quantity")) & ", "
                            End If
                        Next tempMullPartDoorLocking
                    Next TempTempMultilevelBom

                Case "Door Strikes"
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
                    Dim HdwSeries As String = GetInstructionValues(tempMultilevelBom.Instructions("Series"))
                    If HdwSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwSeries & ", "

                    Dim HdwUnitOper As String = GetInstructionValues(tempMultilevelBom.Instructions("Unit Operation"))
                    If HdwUnitOper.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwUnitOper & ", "

                    ' Strikes follow the hardware pattern, with strike type and individual part in
                    ' place of the handle fields.
                    Dim HdwStrkType As String = GetInstructionValues(tempMultilevelBom.Instructions("Strike Type"))
                    If HdwStrkType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwStrkType & ", "

                    Dim HdwIndiv As String = GetInstructionValues(tempMultilevelBom.Instructions("Individual Part"))
                    If HdwIndiv.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwIndiv & ", "

                    Dim HdwFinsColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If HdwFinsColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwFinsColor & ", "

                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                    For Each TempTempMultilevelBom As MultilevelBom In tempMultilevelBom
                        For Each tempMullPartDoorLocking As MultilevelBomPart In TempTempMultilevelBom.Parts
                            Dim myPartTypeDoorLocking As String = GetInstructionValues(tempMullPartDoorLocking.Instructions("Part Type"))
                            If myPartTypeDoorLocking.StartsWith("Complementary Item") Then
                                WorkOrderDescription = WorkOrderDescription & myPartTypeDoorLocking & ": " & tempMullPartDoorLocking.ID & " " & tempMullPartDoorLocking.Description & ", Quantity: " & GetInstructionValues(tempMullPartDoorLocking.Instructions("Quantity")) & ", "
                            End If
                        Next tempMullPartDoorLocking
                    Next TempTempMultilevelBom


                Case "Window Operating/Locking Hardware"
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
                    Dim HdwSeries As String = GetInstructionValues(tempMultilevelBom.Instructions("Series"))
                    If HdwSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwSeries & ", "

                    ' Window hardware adds component product, model, attachment and component
                    ' part, then the complementary items found under the root node's children.
                    Dim HdwComponentProduct = GetInstructionValues(tempMultilevelBom.Instructions("Component Product"))
                    If HdwComponentProduct.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwComponentProduct & ", "

                    Dim HdwModel As String = GetInstructionValues(tempMultilevelBom.Instructions("Model"))
                    If HdwModel.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwModel & ", "

                    Dim HdwType As String = GetInstructionValues(tempMultilevelBom.Instructions("Hardware Type"))
                    If HdwType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwType & ", "

                    Dim HdwPartAttachedTo As String = GetInstructionValues(tempMultilevelBom.Instructions("This Part is Attached To or Associated With"))
                    If HdwPartAttachedTo.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwPartAttachedTo & ", "

                    Dim HdwCompPart As String = GetInstructionValues(tempMultilevelBom.Instructions("Hardware Component Part"))
                    If HdwCompPart.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwCompPart & ", "

                    Dim HdwIndiv As String = GetInstructionValues(tempMultilevelBom.Instructions("Individual Part"))
                    If HdwIndiv.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwIndiv & ", "

                    Dim HdwFinsColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If HdwFinsColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwFinsColor & ", "

                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                    For Each TempTempMultilevelBom As MultilevelBom In tempMultilevelBom
                        For Each tempMullPartWindowOperatingLocking As MultilevelBomPart In TempTempMultilevelBom.Parts
                            Dim myPartTypeWindowOperatingLocking As String = GetInstructionValues(tempMullPartWindowOperatingLocking.Instructions("Part Type"))
                            If myPartTypeWindowOperatingLocking.StartsWith("Complementary Item") Then
                                WorkOrderDescription = WorkOrderDescription & myPartTypeWindowOperatingLocking & ": " & tempMullPartWindowOperatingLocking.ID & " " & tempMullPartWindowOperatingLocking.Description & ", Quantity: " & GetInstructionValues(tempMullPartWindowOperatingLocking.Instructions("Quantity")) & ", "
                            End If
                        Next tempMullPartWindowOperatingLocking
                    Next TempTempMultilevelBom

                Case "Door Weatherstrip", "Window Weatherstrip"
                    'Work order descriptions for weatherstrip
                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "

                    Dim HdwSeries As String = GetInstructionValues(tempMultilevelBom.Instructions("Series"))
                    If HdwSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwSeries & ", "

                    Dim HdwComponentProduct As String = GetInstructionValues(tempMultilevelBom.Instructions("Component Product"))
                    If HdwComponentProduct.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwComponentProduct & ", "

                    Dim HdwPartAttachedTo As String = GetInstructionValues(tempMultilevelBom.Instructions("This Part is Attached To or Associated With"))
                    If HdwPartAttachedTo.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwPartAttachedTo & ", "

                    Dim HdwFinsColor As String = GetInstructionValues(tempMultilevelBom.Instructions("Color"))
                    If HdwFinsColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwFinsColor & ", "

                    ' Weatherstrip length may be given in inches, in feet or in both. Each length
                    ' carries its unit word.
                    Dim HdwPartLenIn As String = GetInstructionValues(tempMultilevelBom.Instructions("Specify Part Length (in Inches)"))
                    If HdwPartLenIn.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwPartLenIn & " Inches, "

                    Dim HdwPartLenFt As String = GetInstructionValues(tempMultilevelBom.Instructions("Specify Part Length (in Feet)"))
                    If HdwPartLenFt.Length > 0 Then WorkOrderDescription = WorkOrderDescription & HdwPartLenFt & " Feet, "

                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                Case "By Part Number"
                    'Hardware by part number
                    WorkOrderDescription = "By Part Number: "

                    ' By part number keeps its fixed label and adds number, description, unit of
                    ' measure and quantity.
                    Dim strPartNumberId As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Number"))
                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                    Dim strPartDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Description"))
                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                    Dim strPartUnitOfMeasure As String = GetInstructionValues(tempMultilevelBom.Instructions("Part Unit of Measure"))
                    If strPartUnitOfMeasure.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartUnitOfMeasure & ", ")

                    Dim strPartQuantity As String = GetInstructionValues(tempMultilevelBom.Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                Case "Paint/Stain"

                    WorkOrderDescription = WorkOrderTypeFromDimensionSheet & ", "
                    Dim strPartNumberId As String = ""
                    Dim strPartDescription As String = ""
                    Dim strPartQuantity As String = ""
                    ' Paint and stain lists every part of every grandchild node across all of
                    ' Common's windows: its ID, description and quantity, each when present.
                    For Each tempWindow As WeltaRia.AWindow In Common.Windows

                        For Each tempTempMultilevelBom As TormeVex.MultilevelBom In tempWindow.MultiLevelBOM
                            For Each tempTempTempMultilevelBom As MultilevelBom In tempTempMultilevelBom
                                For Each tempPart As TormeVex.MultilevelBomPart In tempTempTempMultilevelBom.Parts
                                    strPartNumberId = tempPart.ID
                                    If strPartNumberId.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartNumberId & ", ")

                                    strPartDescription = tempPart.Description
                                    If strPartDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & (strPartDescription & ", ")

                                    strPartQuantity = GetInstructionValues(tempPart.Instructions("Quantity"))
                                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")
                                Next tempPart
                            Next
                        Next
                    Next tempWindow

                Case "Component Parts Glass Only"

                    ' Most fields come from the root node. Glass type, obscure, tempered and
                    ' grille counts come from its Glass child when the default indexer finds one,
                    ' and from the root otherwise.
                    Dim tempMultigGlassRootNode As MultilevelBom = tempMultilevelBom
                    If Not tempMultilevelBom("Glass") Is Nothing Then
                        tempMultigGlassRootNode = tempMultilevelBom("Glass")
                    End If
                    ' The description is rebuilt from a fixed Glass label, discarding the type
                    ' prefix.
                    WorkOrderDescription = "Glass, "
                    Dim GlassShape As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Shape"))
                    If GlassShape.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassShape & ", "

                    Dim Dpr As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Minimum DP Rating for Glass"))
                    If Dpr.Length > 0 Then WorkOrderDescription = WorkOrderDescription & Dpr & ", "

                    Dim GlassWidth As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Glass Width (Fractional Inches)"))
                    ' Width and height read "24 X 36, ". The " X " is written only together with
                    ' the width.
                    If GlassWidth.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassWidth & " X "
                    Dim GlassHeight As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Glass Height (Fractional Inches)"))
                    If GlassHeight.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassHeight & ", "

                    Dim GlassThickness As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Glass Thickness"))
                    If GlassThickness.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlassThickness & ", "
                    Dim FractionalGlassThickness As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Fractional Glass Thickness"))
                    If FractionalGlassThickness.Length > 0 Then WorkOrderDescription = WorkOrderDescription & FractionalGlassThickness & ", "

                    Dim GlasType As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Glass"))
                    If GlasType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlasType & ", "

                    Dim GlasSpacer As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Glass Spacer"))
                    If GlasSpacer.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlasSpacer & " Spacer, "

                    Dim GlasTypeBase As String = GetInstructionValues(CType(tempMultigGlassRootNode, MultilevelBom).Instructions("Glass Type"))
                    If GlasTypeBase.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlasTypeBase & ", "


                    Dim ObscureGlass As String = GetInstructionValues(tempMultigGlassRootNode.Instructions("Obscure / Opaque Glass"))
                    If ObscureGlass.Length > 0 And ObscureGlass <> "None" Then WorkOrderDescription = WorkOrderDescription & ObscureGlass & ", "

                    Dim Tempered As String = GetInstructionValues(tempMultigGlassRootNode.Instructions("Tempered"))
                    ' Any value containing "Yes" has it replaced by Tempered, so "Yes" prints
                    ' "Tempered".
                    If Tempered.Length > 0 And Tempered.Contains("Yes") Then WorkOrderDescription = WorkOrderDescription & Tempered.Replace("Yes", "Tempered") & ", "

                    Dim DividedLite As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Divided Lites"))
                    If DividedLite.Length > 0 AndAlso DividedLite <> "None" Then WorkOrderDescription = WorkOrderDescription & DividedLite & ", "

                    Dim GlazingGrilleType As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Grille Pattern"))
                    If GlazingGrilleType.Length > 0 Then WorkOrderDescription = WorkOrderDescription & GlazingGrilleType & ", "

                    Dim NumberWide As String = GetInstructionValues(tempMultigGlassRootNode.Instructions("Number Wide"))
                    ' The grille counts read "3 Wide X 2 High, ".
                    If NumberWide.Length > 0 Then WorkOrderDescription = WorkOrderDescription & NumberWide & " Wide X "
                    Dim NumberHigh As String = GetInstructionValues(tempMultigGlassRootNode.Instructions("Number High"))
                    If NumberHigh.Length > 0 Then WorkOrderDescription = WorkOrderDescription & NumberHigh & " High, "

                    Dim strPartQuantity As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")


                Case "Component Parts Screen Only"

                    ' The screen component description is rebuilt from a fixed Screen label.
                    WorkOrderDescription = "Screen, "

                    ' The series comes from the Component Parts question group of the first
                    ' original window, not from an instruction.
                    Dim CompPartSeries As String = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0), _
                        "Component Parts", "Component Series", True, "")
                    If CompPartSeries.Length > 0 Then WorkOrderDescription = WorkOrderDescription & CompPartSeries & ", "

                    Dim ComponentProduct = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Component Product"))
                    If ComponentProduct.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ComponentProduct & ", "

                    Dim tempSpecialHandleLocation As String = ""
                    Dim tempScreenQuestionGroup As QuestionGroup
                    ' The question group is used without a Nothing check, so the first original
                    ' window must have a Component Parts group.
                    tempScreenQuestionGroup = OriginalCommon.Windows(0).QuestionGroups("Component Parts")

                    ' Each optional location question counts only when it exists, is visible and
                    ' has text. Its value gets an inch mark.
                    If (Not tempScreenQuestionGroup.Questions("Special Handle Location") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Special Handle Location").Visible AndAlso _
                            tempScreenQuestionGroup.Questions("Special Handle Location").CurrentStringValue.Length > 0) Then

                        tempSpecialHandleLocation = "Special Handle Location: " & tempScreenQuestionGroup.Questions("Special Handle Location").CurrentStringValue & Chr(34)

                    End If
                    If tempSpecialHandleLocation.Length > 0 Then WorkOrderDescription = WorkOrderDescription & tempSpecialHandleLocation & ", "


                    ' Add the new L-OSV, R-OSV , and screen pin locations to the work order description. Mantis 7060 
                    Dim tempScreenOSVPinLocInfo As String = ""
                    'left osv top plunger location
                    If (Not tempScreenQuestionGroup.Questions("Left Side OSV - Top Plunger Location") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Left Side OSV - Top Plunger Location").Visible AndAlso _
                            tempScreenQuestionGroup.Questions("Left Side OSV - Top Plunger Location").CurrentStringValue.Length > 0) Then
                        tempScreenOSVPinLocInfo = "L-OSV TOP LOC: " & tempScreenQuestionGroup.Questions("Left Side OSV - Top Plunger Location").CurrentStringValue & Chr(34) & ", "
                    End If
                    'left osv bottom plunger location
                    If (Not tempScreenQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location").Visible AndAlso _
                            tempScreenQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location").CurrentStringValue.Length > 0) Then
                        tempScreenOSVPinLocInfo &= "L-OSV BTM LOC: " & tempScreenQuestionGroup.Questions("Left Side OSV - Bottom Plunger Location").CurrentStringValue & Chr(34) & ", "
                    End If
                    'right osv top plunger location
                    If (Not tempScreenQuestionGroup.Questions("Right Side OSV - Top Plunger Location") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Right Side OSV - Top Plunger Location").Visible AndAlso _
                            tempScreenQuestionGroup.Questions("Right Side OSV - Top Plunger Location").CurrentStringValue.Length > 0) Then
                        tempScreenOSVPinLocInfo &= "R-OSV TOP LOC: " & tempScreenQuestionGroup.Questions("Right Side OSV - Top Plunger Location").CurrentStringValue & Chr(34) & ", "
                    End If
                    'right osv bottom plunger location
                    If (Not tempScreenQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location").Visible AndAlso _
                             tempScreenQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location").CurrentStringValue.Length > 0) Then
                        tempScreenOSVPinLocInfo &= "R-OSV BTM LOC: " & tempScreenQuestionGroup.Questions("Right Side OSV - Bottom Plunger Location").CurrentStringValue & Chr(34) & ", "
                    End If
                    'left screen pin locations
                    If (Not tempScreenQuestionGroup.Questions("Screen Pin Location-Left OSV") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Screen Pin Location-Left OSV").Visible AndAlso _
                             tempScreenQuestionGroup.Questions("Screen Pin Location-Left OSV").CurrentStringValue.Length > 0) Then
                        tempScreenOSVPinLocInfo &= "L-OSV PIN LOC: " & tempScreenQuestionGroup.Questions("Screen Pin Location-Left OSV").CurrentStringValue & Chr(34) & ", "
                    End If
                    'right screen pin locations
                    If (Not tempScreenQuestionGroup.Questions("Screen Pin Location-Right OSV") Is Nothing AndAlso tempScreenQuestionGroup.Questions("Screen Pin Location-Right OSV").Visible AndAlso _
                             tempScreenQuestionGroup.Questions("Screen Pin Location-Right OSV").CurrentStringValue.Length > 0) Then
                        tempScreenOSVPinLocInfo &= "R-OSV PIN LOC: " & tempScreenQuestionGroup.Questions("Screen Pin Location-Right OSV").CurrentStringValue & Chr(34) & ", "
                    End If
                    'Add in the left and right L-OSV, R-OSV, and Screen pin locations to the work order description. Mantis 8377.
                    If tempScreenOSVPinLocInfo.Length > 0 Then
                        ' All plunger and pin locations are gathered first and then added as one
                        ' block. Each entry already ends with its own separator.
                        WorkOrderDescription &= tempScreenOSVPinLocInfo
                    End If

                    ' A crossbar position from the ReturnScreenXBar custom value is used when it
                    ' is above 0 and below 999, rounded to the nearest 1/64 inch. Otherwise, an
                    ' answer containing Custom supplies the special location text.
                    Dim tempScreenXBar As Single = CustomValue("ReturnScreenXBar", OriginalCommon, OriginalCommon.Windows(0))
                    If tempScreenXBar > 0 And tempScreenXBar < 999 Then
                        Dim ScreenXBarLocation As String = convertdecimaltofraction(tempScreenXBar, 0.015625, TormeVex.GeneralMath.RoundDirection.Closest) & Chr(34)
                        WorkOrderDescription = WorkOrderDescription & "Crossbar Location: " & ScreenXBarLocation & ", "
                    Else
                        Dim CrossBarLocation As String = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0), _
                                            "Component Parts", "Cross Bar Location", True, "")
                        If CrossBarLocation.Contains("Custom") Then
                            ' The special location question is read without existence checks once
                            ' the crossbar answer contains Custom.
                            Dim SpecialCrossBar As String = OriginalCommon.Windows(0).QuestionGroups("Component Parts").Questions("Special Cross Bar Location").CurrentStringValue.ToString
                            WorkOrderDescription = WorkOrderDescription & "Crossbar Location: " & SpecialCrossBar & ", "
                        End If
                    End If

                    Dim ComponentPartScreenWidth As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Screen OSM Width (Fractional Inches)"))
                    ' The size reads width X height, and each part is added only when present.
                    If ComponentPartScreenWidth.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ComponentPartScreenWidth & " X "
                    Dim ComponentPartScreenHeight As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Screen OSM Height (Fractional Inches)"))
                    If ComponentPartScreenHeight.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ComponentPartScreenHeight & ", "

                    Dim ScreenMesh As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Mesh Type"))
                    If ScreenMesh.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ScreenMesh & " Mesh, "

                    Dim strPartScreenColor As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Screen Color"))


                    If strPartScreenColor.Length > 0 Then WorkOrderDescription = WorkOrderDescription & strPartScreenColor & ", "

                    Dim strPartQuantity As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Quantity"))
                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")

                Case "Other Shape"
                    ' Other shapes add only the item description to the default type prefix.
                    Dim ItemDescription As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Item Description"))
                    If ItemDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ItemDescription & ", "

                Case "Panel Insert"

                    ' Panel insert text puts separators before each value instead of after it, so
                    ' the shared trim step finds nothing to remove.
                    WorkOrderDescription = "Panel Insert"

                    If Not tempMultilevelBom Is Nothing Then
                        Dim WhichPanelInsertPart As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Panel Insert Part"))
                        If WhichPanelInsertPart <> "" Then
                            WorkOrderDescription &= ", " & WhichPanelInsertPart
                        End If

                        Dim panelInsertWidth As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Panel Insert Width (Fractional Inches)"))
                        Dim panelInsertHeight As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Panel Insert Height (Fractional Inches)"))

                        ' The size is shown only when both dimensions are present.
                        If panelInsertWidth <> "" And panelInsertHeight <> "" Then
                            WorkOrderDescription &= ", " & panelInsertWidth & " X " & panelInsertHeight
                        End If

                        Dim ext As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_ColorFinish_Exterior"))
                        If ext <> "" Then
                            WorkOrderDescription &= ", Exterior " & ext
                        End If

                        Dim int As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("DW_ColorFinish_Interior"))
                        If int <> "" Then
                            WorkOrderDescription &= ", Interior " & int
                        End If

                        Dim FactoryInstall As String = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Factory Install Into Another Line"))
                        If FactoryInstall = "Yes" Then WorkOrderDescription &= ", Install Into Another Line: " & GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("Which Line to Install"))
                    End If

                Case Else

                    ' Component part type prefers the Component Part Type question and falls back
                    ' to Replacement Component Part Type.
                    Dim WindowComponentPartType As String = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0), _
                                        "Unit", "Component Part Type", True, "")
                    If WindowComponentPartType = "" Then
                        WindowComponentPartType = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0), _
                                            "Unit", "Replacement Component Part Type", True, "")
                    End If

                    ' Parts are listed unless the type is Component Part Kit and the part type is
                    ' one of the three listed. Those three kinds have their own branches below.
                    If Not (WorkOrderTypeFromDimensionSheet = "Component Part Kit" And _
                    (WindowComponentPartType = "Other Component" Or WindowComponentPartType = "Glazing Bead" Or WindowComponentPartType = "Weatherstrip")) Then
                        For Each TempTempMultilevelBom As TormeVex.MultilevelBom In Common.MultiLevelBOM
                            For Each tempPart As TormeVex.MultilevelBomPart In TempTempMultilevelBom.Parts
                                ' Top-level parts whose ID begins with the fixed prefix are
                                ' skipped.
                                If Not tempPart.ID.StartsWith("Bradedor") Then
                                    Dim MethodOfInvetory As String = GetInstructionValues(tempPart.Instructions("Inventory Method"))
                                    ' MTS and PTS parts print ID and description. MTO and PTO
                                    ' parts print profile, description and cut length. Any other
                                    ' method prints ID and description.
                                    Select Case MethodOfInvetory
                                        Case "MTS", "PTS"
                                            WorkOrderDescription = WorkOrderDescription & (tempPart.ID)
                                            WorkOrderDescription = WorkOrderDescription & ", " & tempPart.Description & ", "
                                        Case "MTO", "PTO"
                                            Dim MtoPartProfile As String = GetInstructionValues(tempPart.Instructions("Profile"))
                                            WorkOrderDescription = WorkOrderDescription & MtoPartProfile & ", "
                                            WorkOrderDescription = WorkOrderDescription & tempPart.Description & ", "
                                            WorkOrderDescription = WorkOrderDescription & GetInstructionValues(tempPart.Instructions("Cut Length (Fractional Inches)")) & ", "
                                        Case Else
                                            WorkOrderDescription = WorkOrderDescription & tempPart.ID & ", " & tempPart.Description & ", "
                                    End Select
                                    ' Cut length and quantity are then appended for each listed
                                    ' part, after the method-specific text.
                                    Dim iCutLength As String = GetInstructionValues(tempPart.Instructions("Cut Length (Fractional Inches)"))
                                    If iCutLength.Length > 0 Then WorkOrderDescription = WorkOrderDescription & iCutLength & ", "
                                    Dim strPartQuantity As String = GetInstructionValues(tempPart.Instructions("Quantity"))
                                    If strPartQuantity.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ("Quantity: " & strPartQuantity & ", ")
                                End If
                            Next
                        Next TempTempMultilevelBom
                        ' The windows' bill-of-materials nodes are walked two levels down, and
                        ' their parts are listed with the same method rules. Here empty profiles
                        ' and cut lengths are skipped, and the two named labor and overhead IDs
                        ' are left out.
                        For Each win As WeltaRia.AWindow In Common.Windows
                            For Each tempTempMultilevelBom As TormeVex.MultilevelBom In win.MultiLevelBOM
                                For Each tempTempMultilevelBom1 As TormeVex.MultilevelBom In tempTempMultilevelBom
                                    For Each tempPart As TormeVex.MultilevelBomPart In tempTempMultilevelBom1.Parts
                                        Dim MethodOfInvetory As String = GetInstructionValues(tempPart.Instructions("Inventory Method"))
                                        Select Case MethodOfInvetory
                                            Case "MTS", "PTS"
                                                WorkOrderDescription = WorkOrderDescription & (tempPart.ID)
                                                WorkOrderDescription = WorkOrderDescription & ", " & tempPart.Description & ", "
                                            Case "MTO", "PTO"
                                                Dim MtoPartProfile As String = GetInstructionValues(tempPart.Instructions("Profile"))
                                                If MtoPartProfile.Length > 0 Then WorkOrderDescription = WorkOrderDescription & MtoPartProfile & ", "
                                                WorkOrderDescription = WorkOrderDescription & tempPart.Description & ", "
                                                Dim MtoPartCutLength As String = GetInstructionValues(tempPart.Instructions("Cut Length (Fractional Inches)"))
                                                If MtoPartCutLength.Length > 0 Then WorkOrderDescription = WorkOrderDescription & MtoPartCutLength & ", "
                                            Case Else
                                                If tempPart.ID <> "Bradedor Labor" AndAlso tempPart.ID <> "Bradedor Overhead" Then
                                                    WorkOrderDescription = WorkOrderDescription & tempPart.ID & ", " & tempPart.Description & ", "
                                                End If
                                        End Select

                                    Next
                                    ' A grandchild with no parts of its own is expanded one more
                                    ' level. Mill parts for painted parts are skipped there, as in
                                    ' the mull kit branch.
                                    If tempTempMultilevelBom1.Parts.Count = 0 Then
                                        For Each tempTempMultilevelBom2 As TormeVex.MultilevelBom In tempTempMultilevelBom1
                                            For Each tempPart As TormeVex.MultilevelBomPart In tempTempMultilevelBom2.Parts
                                                If Not ((GetInstructionValues(tempPart.Instructions("BOM_MillPartForPaintedPart")) = "True" And GetInstructionValues(tempPart.Instructions("Color")) = "Mill")) Then
                                                    Dim MethodOfInvetory As String = GetInstructionValues(tempPart.Instructions("Inventory Method"))
                                                    Select Case MethodOfInvetory
                                                        Case "MTS", "PTS"
                                                            WorkOrderDescription = WorkOrderDescription & (tempPart.ID)
                                                            WorkOrderDescription = WorkOrderDescription & ", " & tempPart.Description & ", "
                                                        Case "MTO", "PTO"
                                                            Dim PartProfile As String = GetInstructionValues(tempPart.Instructions("Profile"))
                                                            If PartProfile.Length > 0 Then WorkOrderDescription = WorkOrderDescription & PartProfile & ", "
                                                            WorkOrderDescription = WorkOrderDescription & tempPart.Description & ", "
                                                            Dim sPartCutLength As String = GetInstructionValues(tempPart.Instructions("Cut Length (Fractional Inches)"))
                                                            If sPartCutLength.Length > 0 Then WorkOrderDescription = WorkOrderDescription & sPartCutLength & ", "
                                                        Case Else
                                                            If tempPart.ID <> "Bradedor Labor" AndAlso tempPart.ID <> "Bradedor Overhead" Then
                                                                WorkOrderDescription = WorkOrderDescription & tempPart.ID & ", " & tempPart.Description & ", "
                                                            End If
                                                    End Select
                                                End If
                                            Next
                                        Next
                                    End If
                                Next TempTempMultilevelBom1
                            Next
                        Next win
                    ElseIf WindowComponentPartType = "Other Component" Then
                        ' Other components describe themselves from their instructions. The
                        ' component length becomes OverallSize even when it is empty.
                        Dim sTempMultilevelBomDescription As String = GetInstructionValues(tempMultilevelBom.Instructions("Other Component Description (Required)"))
                        If sTempMultilevelBomDescription.Length > 0 Then WorkOrderDescription = WorkOrderDescription & sTempMultilevelBomDescription & ", "

                        Dim sOtherComponentPartNumber As String = GetInstructionValues(tempMultilevelBom.Instructions("Other Component Part Number (If Available)"))
                        If sOtherComponentPartNumber.Length > 0 Then WorkOrderDescription = WorkOrderDescription & sOtherComponentPartNumber & ", "

                        Dim sTempMultilevelBomExterior As String = GetInstructionValues(tempMultilevelBom.Instructions("Exterior Finish and Color"))
                        If sTempMultilevelBomExterior.Length > 0 Then WorkOrderDescription = WorkOrderDescription & sTempMultilevelBomExterior & ", "

                        Dim sTempMultilevelBomInterior As String = GetInstructionValues(tempMultilevelBom.Instructions("Interior Finish and Color"))
                        If sTempMultilevelBomInterior.Length > 0 Then WorkOrderDescription = WorkOrderDescription & sTempMultilevelBomInterior & ", "

                        Dim tempMultilevelBomLength As String = GetInstructionValues(tempMultilevelBom.Instructions("Component Length"))
                        If tempMultilevelBomLength.Length > 0 Then WorkOrderDescription = WorkOrderDescription & "Length: " & tempMultilevelBomLength & ", "
                        OverallSize = tempMultilevelBomLength

                    ElseIf WindowComponentPartType = "Glazing Bead" Or WindowComponentPartType = "Weatherstrip" Then
                        ' Glazing bead and weatherstrip kits add the part type and the named
                        ' piece.
                        WorkOrderDescription = WorkOrderDescription & WindowComponentPartType & ", "
                        Dim WhichPiece As String = GetInstructionValues(tempMultilevelBom.Instructions("Which Piece"))
                        If WhichPiece.Length > 0 Then WorkOrderDescription = WorkOrderDescription & "Which Piece: " & WhichPiece & ", "
                    End If

                    ' Component part kits add the component part and each distinct cut length from
                    ' the Loose Component Parts child. tempStr records what was written, so a
                    ' length such as "24" is skipped once "24, " is listed.
                    If WorkOrderDescription.StartsWith("Component Part Kit, ") Then
                        Dim ComponentPart As String = GetInstructionValues(tempMultilevelBom.Instructions("Component Part"))
                        If ComponentPart.Length > 0 Then WorkOrderDescription = WorkOrderDescription & ComponentPart & ", "
                        For Each TempTempMultilevelBom As MultilevelBom In tempMultilevelBom
                            If TempTempMultilevelBom.Name = "Loose Component Parts" Then
                                Dim tempStr As String = ""
                                For Each partLoose As MultilevelBomPart In TempTempMultilevelBom.Parts
                                    Dim CutLength As String = GetInstructionValues(partLoose.Instructions("Cut Length (Fractional Inches)"))
                                    If CutLength.Length > 0 And Not tempStr.Contains(CutLength) Then
                                        WorkOrderDescription = WorkOrderDescription & CutLength & ", "
                                        tempStr = tempStr & CutLength & ", "
                                    End If
                                Next
                            End If
                        Next
                    End If

            End Select

            If Not tempMultilevelBom Is Nothing Then

                Dim UnitMacPacSO = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("MacPac Sales Order Number"))
                If UnitMacPacSO <> "" Then WorkOrderDescription = WorkOrderDescription & "MacPac Sales Order " & UnitMacPacSO & " "

                Dim UnitMacPacLineNumber = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("MacPac Sales Order Line Number"))
                If UnitMacPacLineNumber <> "" Then WorkOrderDescription = WorkOrderDescription & "Line " & UnitMacPacLineNumber & ", "

                Dim UnitReynapro = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("ReynaPro Quotation Number"))
                If UnitReynapro <> "" Then WorkOrderDescription &= "ReynaPro Quotation " & UnitReynapro & " "

                Dim UnitReynaproPosition = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("ReynaPro Position"))
                If UnitReynaproPosition <> "" Then WorkOrderDescription &= "Position " & UnitReynaproPosition & ", "

                Dim UnitReynaproField = GetInstructionValues(CType(tempMultilevelBom, MultilevelBom).Instructions("ReynaPro Field"))
                If UnitReynaproField <> "" Then WorkOrderDescription &= "Field " & UnitReynaproField & ", "

            End If


            ' Removes one trailing ", ", so "Glass, Tinted, " becomes "Glass, Tinted". Text that
            ' ends any other way is left unchanged.
            If WorkOrderDescription.EndsWith(", ") Then WorkOrderDescription = WorkOrderDescription.Remove(WorkOrderDescription.Length - 2, 2)
            Dim clsX As TormeVex.NameValue.clsNameValue


            ' ExtraFields is cast to a name-value list. A special-information field equal to CBO
            ' puts the back-order label in front of the description.
            For Each clsX In CType(Common.ExtraFields, TormeVex.NameValue.clsNameValueList)
                If clsX.Name = "Description_ExtraFields_SpecialInformation" And clsX.Value = "CBO" Then
                    WorkOrderDescription = "Component Back-Order, " & WorkOrderDescription
                    Exit For
                End If
            Next
            ' The FSC Unit prefix is added after the back-order label, so it ends up first: "X"
            ' becomes "Component Back-Order, X" and then "<FSC answer>, Component Back-Order, X".
            ' An answer of "No" or an empty answer adds nothing.
            Dim strFSCUnit = CommonConstants.GetQuestionCurrentBackEndValue(OriginalCommon.Windows(0), _
                "Species-Finish-Color", "FSC Unit", True, "")
            If strFSCUnit.Length > 0 Then
                If strFSCUnit <> "No" Then
                    WorkOrderDescription = strFSCUnit & ", " & WorkOrderDescription
                End If
            End If

            ' Stores the finished text on the root node, which the outer test guarantees is
            ' present.
            AddNewAssembyInstruction(CType(tempMultilevelBom, MultilevelBom), "Work Order Description", WorkOrderDescription)

            ' Overall Size is written only when a branch set one. A trailing ", " left by the cut
            ' length branches is removed, so "72 1/2, " becomes "72 1/2".
            If OverallSize.Length > 0 Then
                If OverallSize.EndsWith(", ") Then
                    OverallSize = OverallSize.Remove(OverallSize.Length - 2, 2)
                End If
                AddNewAssembyInstruction(CType(tempMultilevelBom, MultilevelBom), "Overall Size", OverallSize)
            End If
        End If

        ' Each additional line is described by calling this method again, with the current line as
        ' its original line, so nested additional lines are handled depth-first. This runs even
        ' when no description was written above.
        For i As Integer = 0 To Common.AdditionalLines.Count - 1
            WorkOrderDescriptions(CType(Common.AdditionalLines(i), VSACommon), Common)
        Next

        ' Additional lines attached to the window group of each windowset are handled the same
        ' way. A group shared by several windowsets is visited once for each of them.
        For Each Windowset As Windowset In Common.WindowSets
            For i As Integer = 0 To Windowset.ParentWindowGroup.AdditionalLines.Count - 1
                WorkOrderDescriptions(CType(Windowset.ParentWindowGroup.AdditionalLines(i), VSACommon), Common)
            Next
        Next

    End Sub


End Class

' Adds hardware-schedule instructions to one assembly of a window's multilevel bill of materials:
' one routine handles frame assemblies and the other handles sash assemblies. Each routine reads
' the window's configurator answers and returns early on disqualifying values. Each takes its
' sequence value from the "Product Sequence" instruction of the window's first top-level BOM, so
' that BOM must already carry the instruction. Each then appends a named schedule instruction and,
' for a "Yes" or "No" hardware answer, a "Hardware Applied" marker. On a dev server, the sash
' routine also picks an image file name from product type, model, sill, performance, hinging and
' panel count, and attaches it to the assembly's "Sash Hardware" child.
Imports TormeVex
Imports ZALDETIA.DataLayer
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "1043M - Casement Frame Hardware Schedule"
    ''' <summary>
    ''' Adds the 1043M frame schedule to a frame assembly; any of the guards below returns with the
    ''' assembly untouched, so it changes only when every guard passes and the top BOM has a product
    ''' sequence.
    ''' </summary>
    Private Sub Add_1043M_CasementFrameHardwareScheduleInstruction(ByVal oWindow As AWindow, _
                                                 ByVal oAssembly As MultilevelBom)
        'Create the instruction
        Dim oInstruction As MultilevelBomInstruction
        Dim oBom As MultilevelBom
        ' Hinging and With Hardware are read in the declarations, before the guards, so both
        ' answers are fetched even when the method returns at the first check.
        Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' Receives the raw value of the top BOM's "Product Sequence" instruction, which is
        ' combined into the schedule instruction's name.
        Dim strSequenceToUse As String
        Dim WithHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Hardware", True)

        ' MultiLevelBOM(0) is indexed below, so an empty BOM list has to return here before that
        ' index is taken.
        If oWindow.MultiLevelBOM.Count = 0 Then Exit Sub
        ' String.Contains is case-sensitive, so only assembly names holding "Frame" with that
        ' capital get the instruction; "frame" alone fails.
        If oAssembly.Name.Contains("Frame") = False Then Exit Sub
        ' A window hinging answer of exactly "S" gets no frame schedule.
        If strHinging = "S" Then Exit Sub
        ' A "No" hardware answer ends the method here, before either instruction is added.
        If WithHardware = "No" Then Exit Sub

        ' The sequence always comes from the first top-level BOM rather than from oAssembly, so
        ' every assembly of the window is stamped with the same sequence value.
        oBom = oWindow.MultiLevelBOM(0)

        ' Without a "Product Sequence" instruction the method returns before adding anything;
        ' checking first also keeps the .Value() call below off a missing instruction.
        If oBom.Instructions("Product Sequence") Is Nothing Then Exit Sub
        strSequenceToUse = oBom.Instructions("Product Sequence").Value()

        ' AppendInstructionSequence combines the fixed schedule text with the sequence value, and
        ' its result is the instruction's only constructor argument.
        oInstruction = _
            New MultilevelBomInstruction( _
                AppendInstructionSequence("1043M - Casement Frame Hardware Schedule", strSequenceToUse))

        'Add the instruction to the assembly
        oAssembly.Instructions.Add(oInstruction)

        ' The marker starts as "No Hardware" and is overwritten only for "Yes". Because "No"
        ' already returned above, in this method only "Yes" reaches the block, and any other
        ' answer adds no marker.
        If WithHardware = "No" Or WithHardware = "Yes" Then
            Dim oHardwareApplied As MultilevelBomInstruction
            oHardwareApplied = New MultilevelBomInstruction("Hardware Applied", "No Hardware")
            If WithHardware = "Yes" Then
                oHardwareApplied.Value = "Hardware Applied"
            End If
            ' The marker is added after the schedule instruction, so in oAssembly.Instructions the
            ' schedule comes first.
            oAssembly.Instructions.Add(oHardwareApplied)
        End If
    End Sub
#End Region

#Region "1126M - Teutonic Sash Hardware Schedule"
    ''' <summary>
    ''' Adds the 1126M sash schedule and hardware marker to a sash assembly, then, only on a dev
    ''' server, picks an image name for its "Sash Hardware" child. The steps run in order: glass
    ''' guards, answer reads, structural guards, instructions, image selection.
    ''' </summary>
    Private Sub Add_1126M_TeutonicSashHardwareSchedule(ByVal oWindow As AWindow, _
                                                         ByVal oAssembly As MultilevelBom)
        'Create the instruction
        Dim oInstruction As MultilevelBomInstruction
        ' Set once from CC_IsUserOnDevServer and used only to gate the image selection at the end.
        Dim bIsDevServer As Boolean
        Dim strHinging, strSequenceToUse, strPerformance As String

        ' Glass-only units and stand-alone component-parts glass units return before any other
        ' answer is read or any instruction is added.
        If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True) = "Glass Only" Then Exit Sub 'IF GLASS Only, DON'T ALLOW
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) = True Then Exit Sub

        strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' Sash hinging is read from the assembly's own instructions, while strHinging comes from
        ' the window's Unit answers; both feed the guards and the later image choice.
        Dim strSashHinging As String = GetInstructionValues(oAssembly.Instructions("Sash Hinging"))
        Dim WithHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Hardware", True)
        ' The product name selects the Select Case branch below; only "Entrance Door", "Swinging
        ' Door", "Tilt-Turn" and "Tilt-Slide Door" can produce an image, and any other name yields
        ' none.
        Dim strProductType As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' Performance is tested mostly by substring below, so one answer can satisfy several
        ' checks, for example both "Impact" and "Commercial" if it contains both words.
        strPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)

        ' Same empty-list guard as the frame routine, needed before MultiLevelBOM(0) is read.
        If oWindow.MultiLevelBOM.Count = 0 Then Exit Sub
        ' Case-sensitive check: only assemblies whose name contains "Sash" continue.
        If oAssembly.Name.Contains("Sash") = False Then Exit Sub
        ' Either a window hinging of "S" or a sash hinging of exactly "Fixed" means no sash
        ' schedule.
        If strHinging = "S" Or strSashHinging = "Fixed" Then Exit Sub

        Dim oBom As MultilevelBom = oWindow.MultiLevelBOM(0)

        ' No product sequence on the top BOM means no instructions at all, and the image step is
        ' skipped as well.
        If oBom.Instructions("Product Sequence") Is Nothing Then Exit Sub
        strSequenceToUse = oBom.Instructions("Product Sequence").Value()

        oInstruction = _
            New MultilevelBomInstruction( _
                AppendInstructionSequence("1126M - Teutonic Sash Hardware Schedule", strSequenceToUse))

        'Add the instruction to the assembly
        oAssembly.Instructions.Add(oInstruction)

        ' Unlike the frame routine, "No" is not filtered out earlier, so here "No" adds a marker
        ' valued "No Hardware" and "Yes" one valued "Hardware Applied"; other answers add no
        ' marker.
        If WithHardware = "No" Or WithHardware = "Yes" Then
            Dim oHardwareApplied As MultilevelBomInstruction
            oHardwareApplied = New MultilevelBomInstruction("Hardware Applied", "No Hardware")
            If WithHardware = "Yes" Then
                oHardwareApplied.Value = "Hardware Applied"
            End If
            oAssembly.Instructions.Add(oHardwareApplied)
        End If

        ' Everything after this point runs only when CC_IsUserOnDevServer returns True; otherwise
        ' the method ends once the marker is added.
        bIsDevServer = CC_IsUserOnDevServer(oWindow)

        If bIsDevServer = True Then
            ' strImage starts empty and is only ever assigned inside the loops, never cleared; the
            ' empty-string test after the parts loop decides whether an image instruction is
            ' written.
            Dim strImage As String = ""
            ' The sill answer is read from the window's ParentWrapping, not from the window
            ' itself, under "Casing-Jambs-Trim".
            Dim strSillType As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
            Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            ' Stays 0 when there is no parent window set or no "Number of Panels Wide" question,
            ' and 0 fails every "= 1" test. Example: a Swinging Door with no such question goes
            ' down the two-or-four-panel branch.
            Dim fNumberOfPanelsWide As Single = 0

            Dim bIsSecondarySash As Boolean = False
            Dim bIsCenterSash As Boolean = False


            ' AndAlso short-circuits, so LayoutQuestions is never read from a Nothing window set.
            If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                fNumberOfPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If

            ' Any sash hinging containing "Secondary" marks this sash as secondary, which selects
            ' the Secondary rather than the Primary French door image further down.
            If strSashHinging.Contains("Secondary") Then bIsSecondarySash = True 'Determine if Secondary Sash and Hinging Contains Secondary
            bIsCenterSash = False

            ' Center-sash detection for Tilt-Slide Door applies only at exactly 4 panels. FAAFL is
            ' matched against the assembly Name and FAAFR against its Description. Example: 4
            ' panels, hinging "FAAFL", Name "Sash - Center/Left" sets bIsCenterSash True.
            If strProductType = "Tilt-Slide Door" Then
                If fNumberOfPanelsWide = 4 Then 'For Center Pane
                    If strHinging = "FAAFL" AndAlso oAssembly.Name = "Sash - Center/Left" Then
                        bIsCenterSash = True
                    ElseIf strHinging = "FAAFR" AndAlso oAssembly.Description = "Sash - Center/Right" Then
                        bIsCenterSash = True
                    End If
                End If

            ElseIf strProductType = "QuadSlidingDoor" Then

                ' For QuadSlidingDoor no panel count is checked, and the same Name-for-left,
                ' Description-for-right split applies.
                If strHinging = "FAAFL" Then
                    If oAssembly.Name = "Sash - Center/Left" Then
                        bIsCenterSash = True
                    End If
                ElseIf strHinging = "FAAFR" AndAlso oAssembly.Description = "Sash - Center/Right" Then
                    bIsCenterSash = True
                End If

            End If

            ' Walks the assembly's child BOMs; only children named exactly "Sash Hardware" are
            ' examined, and only they can receive the image instruction.
            For Each oFCM As MultilevelBom In oAssembly
                If oFCM.Name = "Sash Hardware" Then
                    Dim strPartClassValue As String
                    ' The branches below depend only on window answers, not on the part itself, so
                    ' each Hardware part recomputes the same name; the loop therefore sets an
                    ' image only if at least one part has Part Class "Hardware".
                    For Each oPart As MultilevelBomPart In oFCM.Parts
                        strPartClassValue = GetInstructionValues(oPart.Instructions("Part Class"))
                        ' Parts whose Part Class value is Nothing are skipped, and only the exact
                        ' value "Hardware" goes on to the product switch.
                        If strPartClassValue IsNot Nothing Then
                            If strPartClassValue = "Hardware" Then
                                Select Case strProductType
                                    Case "Entrance Door"

                                        ' Entrance doors get an image only for models containing
                                        ' "Europe" with a sill containing "Aluminum" or "ADA";
                                        ' other combinations leave strImage unchanged.
                                        If strModel.Contains("Europe") Then
                                            If strSillType.Contains("Aluminum") Then
                                                ' Contains("R") is tested before Contains("L"), so a
                                                ' hinging code holding both letters always takes the
                                                ' right-hand image.
                                                If strHinging.Contains("R") Then
                                                    strImage = "Entrance Door Panic Hrdw Alum Sill HR OSV.jpg"
                                                ElseIf strHinging.Contains("L") Then
                                                    strImage = "Entrance Door Panic Hrdw Alum Sill HL OSV.jpg"
                                                End If
                                            ElseIf strSillType.Contains("ADA") Then
                                                If strHinging.Contains("R") Then
                                                    strImage = "Entrance Door Panic Hrdw Ada Sill HR OSV.jpg"
                                                ElseIf strHinging.Contains("L") Then
                                                    strImage = "Entrance Door Panic Hrdw Ada Sill HL OSV.jpg"
                                                End If
                                            End If
                                        End If
                                    Case "Swinging Door"

                                        ' North American swinging doors split on panel count:
                                        ' exactly 1 gives the single outswing images, and anything
                                        ' else (2, 4, or 0 when the question is missing) gives the
                                        ' French door images.
                                        If strModel.Contains("North American") Then

                                            If fNumberOfPanelsWide = 1 Then

                                                If strSillType.Contains("Aluminum") Then
                                                    ' With a sill containing "Aluminum", only Commercial
                                                    ' performance yields an image. With a sill of
                                                    ' exactly "Frame all 4 Sides", Commercial, Impact or
                                                    ' High Velocity Hurricane Zone all do.
                                                    If strPerformance.Contains("Commercial") Then
                                                        If strHinging.Contains("R") Then
                                                            strImage = "Outswing Sash Hrdw HR ISV.jpg"
                                                        ElseIf strHinging.Contains("L") Then
                                                            strImage = "Outswing Sash Hrdw HL ISV.jpg"
                                                        End If
                                                    End If
                                                ElseIf strSillType = "Frame all 4 Sides" Then
                                                    If strHinging.Contains("R") Then
                                                        If strPerformance.Contains("Commercial") Or _
                                                            strPerformance.Contains("Impact") Or strPerformance.Contains("High Velocity Hurricane Zone") Then
                                                            strImage = "Outswing Sash Hrdw HR ISV.jpg"
                                                        End If
                                                    ElseIf strHinging.Contains("L") Then
                                                        If strPerformance.Contains("Commercial") Or _
                                                            strPerformance.Contains("Impact") Or strPerformance.Contains("High Velocity Hurricane Zone") Then
                                                            strImage = "Outswing Sash Hrdw HL ISV.jpg"
                                                        End If
                                                    End If
                                                End If
                                            Else 'Two or Four Panes Wide
                                                If strSillType.Contains("Aluminum") Then
                                                    If strPerformance.Contains("Commercial") Then
                                                        ' Multi-panel branches compare hinging exactly to
                                                        ' "AR" or "AL" rather than by substring, then
                                                        ' bIsSecondarySash picks Secondary or Primary.
                                                        ' Example: "AL" with a sash hinging containing
                                                        ' "Secondary" gives the Secondary Left image.
                                                        If strHinging = "AR" Then

                                                            If bIsSecondarySash = True Then
                                                                strImage = "French Door Sash Hrdw Secondary Right ISV.jpg"
                                                            Else
                                                                strImage = "French Door Sash Hrdw Primary Right ISV.jpg"
                                                            End If
                                                        ElseIf strHinging = "AL" Then

                                                            If bIsSecondarySash = True Then
                                                                strImage = "French Door Sash Hrdw Secondary Left ISV.jpg"
                                                            Else
                                                                strImage = "French Door Sash Hrdw Primary Left ISV.jpg"
                                                            End If
                                                        End If
                                                    End If
                                                ElseIf strSillType = "Frame all 4 Sides" Then
                                                    ' For "Frame all 4 Sides" the performance test wraps
                                                    ' both hinging cases, the reverse of the Aluminum
                                                    ' branch above, where performance is tested first
                                                    ' too but Commercial alone qualifies.
                                                    If strPerformance.Contains("Commercial") Or _
                                                        strPerformance.Contains("Impact") Or strPerformance.Contains("High Velocity Hurricane Zone") Then
                                                        If strHinging = "AR" Then

                                                            If bIsSecondarySash = True Then
                                                                strImage = "French Door Sash Hrdw Secondary Right ISV.jpg"
                                                            Else
                                                                strImage = "French Door Sash Hrdw Primary Right ISV.jpg"
                                                            End If
                                                        ElseIf strHinging = "AL" Then

                                                            If bIsSecondarySash = True Then
                                                                strImage = "French Door Sash Hrdw Secondary Left ISV.jpg"
                                                            Else
                                                                strImage = "French Door Sash Hrdw Primary Left ISV.jpg"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        ElseIf strModel.Contains("Europe") Then
                                            ' European single-panel doors need Commercial
                                            ' performance for both sill types; Impact or hurricane
                                            ' answers give no image here.
                                            If fNumberOfPanelsWide = 1 Then
                                                If strSillType.Contains("Aluminum") Then
                                                    If strPerformance.Contains("Commercial") Then
                                                        If strHinging.Contains("R") Then
                                                            strImage = "Outswing Sash Hrdw HR ISV.jpg"
                                                        ElseIf strHinging.Contains("L") Then
                                                            strImage = "Outswing Sash Hrdw HL ISV.jpg"
                                                        End If
                                                    End If
                                                ElseIf strSillType = "Frame all 4 Sides" Then
                                                    If strPerformance.Contains("Commercial") Then
                                                        If strHinging.Contains("R") Then
                                                            strImage = "Outswing Sash Hrdw HR ISV.jpg"
                                                        ElseIf strHinging.Contains("L") Then
                                                            strImage = "Outswing Sash Hrdw HL ISV.jpg"
                                                        End If 'R vs. L
                                                    End If 'Performance
                                                End If 'Sill Type
                                            Else 'Two or Four Panes Wide
                                                ' European multi-panel doors with an Aluminum sill
                                                ' skip the performance check, so any performance
                                                ' gets an image for "AR" or "AL".
                                                If strSillType.Contains("Aluminum") Then
                                                    If strHinging = "AR" Then

                                                        If bIsSecondarySash = True Then
                                                            strImage = "French Door Sash Hrdw Secondary Right ISV.jpg"
                                                        Else
                                                            strImage = "French Door Sash Hrdw Primary Right ISV.jpg"
                                                        End If
                                                    ElseIf strHinging = "AL" Then

                                                        If bIsSecondarySash = True Then
                                                            strImage = "French Door Sash Hrdw Secondary Left ISV.jpg"
                                                        Else
                                                            strImage = "French Door Sash Hrdw Primary Left ISV.jpg"
                                                        End If
                                                    End If 'R vs. L
                                                ElseIf strSillType = "Frame all 4 Sides" Then
                                                    ' With a "Frame all 4 Sides" sill, European
                                                    ' multi-panel doors accept the same three
                                                    ' performance words as the North American branch.
                                                    If strPerformance.Contains("Commercial") Or _
                                                        strPerformance.Contains("Impact") Or strPerformance.Contains("High Velocity Hurricane Zone") Then
                                                        If strHinging = "AR" Then

                                                            If bIsSecondarySash = True Then
                                                                strImage = "French Door Sash Hrdw Secondary Right ISV.jpg"
                                                            Else
                                                                strImage = "French Door Sash Hrdw Primary Right ISV.jpg"
                                                            End If
                                                        ElseIf strHinging = "AL" Then

                                                            If bIsSecondarySash = True Then
                                                                strImage = "French Door Sash Hrdw Secondary Left ISV.jpg"
                                                            Else
                                                                strImage = "French Door Sash Hrdw Primary Left ISV.jpg"
                                                            End If
                                                        End If 'R vs. L
                                                    End If 'Perfomance Check
                                                End If 'Sill Type
                                            End If 'Panes Wide
                                        End If 'Model
                                        'Tilt-Turn
                                    Case "Tilt-Turn"
                                        ' "High Velocity" is matched as a substring, so it also
                                        ' covers "High Velocity Hurricane Zone".
                                        If strModel.Contains("North American") Then
                                            If strPerformance.Contains("Commercial") Or _
                                                strPerformance.Contains("Impact") Or _
                                                strPerformance.Contains("High Velocity") Then
                                                ' Seven exact hinging codes map to images; any other
                                                ' code leaves strImage unchanged.
                                                If strHinging = "TNR" Then
                                                    strImage = "Tilt Turn Sash Hrdw Right.jpg"
                                                ElseIf strHinging = "TNL" Then
                                                    strImage = "Tilt Turn Sash Hrdw Left.jpg"
                                                ElseIf strHinging = "SMTNR" Then
                                                    strImage = "Sill Mounted Sash TurnTilt HR-ISV.jpg"
                                                ElseIf strHinging = "SMTNL" Then
                                                    strImage = "Sill Mounted Sash TurnTilt HL-ISV.jpg"
                                                ElseIf strHinging = "IR" Then
                                                    strImage = "Turn Sash Hrdw Right.jpg"
                                                ElseIf strHinging = "IL" Then
                                                    strImage = "Turn Sash Hrdw Left.jpg"
                                                ElseIf strHinging = "VH" Then
                                                    strImage = "Hopper Sash Hrdw.jpg"
                                                End If
                                            ElseIf strPerformance = "Blast Mitigation" Then
                                                If strHinging = "TNR" Then
                                                    strImage = "Tilt Turn Sash Hrdw Right BRG2.jpg"
                                                ElseIf strHinging = "TNL" Then
                                                    strImage = "Tilt Turn Sash Hrdw Left BRG2.jpg"
                                                End If
                                            End If 'Perfomrance
                                        ElseIf strModel.Contains("Europe") Then
                                            ' European Tilt-Turn uses the same performance words
                                            ' and the same seven hinging codes as the North
                                            ' American branch, without the Blast Mitigation
                                            ' alternative.
                                            If strPerformance.Contains("Commercial") Or _
                                                strPerformance.Contains("Impact") Or strPerformance.Contains("High Velocity") Then
                                                If strHinging = "TNR" Then
                                                    strImage = "Tilt Turn Sash Hrdw Right.jpg"
                                                ElseIf strHinging = "TNL" Then
                                                    strImage = "Tilt Turn Sash Hrdw Left.jpg"
                                                ElseIf strHinging = "SMTNR" Then
                                                    strImage = "Sill Mounted Sash TurnTilt HR-ISV.jpg"
                                                ElseIf strHinging = "SMTNL" Then
                                                    strImage = "Sill Mounted Sash TurnTilt HL-ISV.jpg"
                                                ElseIf strHinging = "IR" Then
                                                    strImage = "Turn Sash Hrdw Right.jpg"
                                                ElseIf strHinging = "IL" Then
                                                    strImage = "Turn Sash Hrdw Left.jpg"
                                                ElseIf strHinging = "VH" Then
                                                    strImage = "Hopper Sash Hrdw.jpg"
                                                End If
                                            End If 'Perfomrance
                                        End If 'Model
                                    Case "Tilt-Slide Door"

                                        If strModel.Contains("North American") Then
                                            ' Tilt-Slide doors pick by exact panel counts 2, 3 or
                                            ' 4; any other count, including 0 from a missing
                                            ' question, gives no image.
                                            If fNumberOfPanelsWide = 2 Then
                                                ' For two panels, "AF" maps to the Left image and
                                                ' "FA" to the Right image, under Standard,
                                                ' Commercial or High Performance.
                                                If strPerformance.Contains("Standard") Or strPerformance.Contains("Commercial") Or _
                                                    strPerformance.Contains("High Performance") Then
                                                    If strHinging = "AF" Then
                                                        strImage = "TS Door Sash Hrdw Left ISV.jpg"
                                                    ElseIf strHinging = "FA" Then
                                                        strImage = "TS Door Sash Hrdw Right ISV.jpg"
                                                    End If
                                                End If 'Performance
                                            ElseIf fNumberOfPanelsWide = 3 Then
                                                ' Three-panel doors need Standard performance, and
                                                ' the four hinging codes each map to their own
                                                ' image.
                                                If strPerformance.Contains("Standard") Then
                                                    If strHinging = "FFAL" Then
                                                        strImage = "TS3 Sash Hrdw Left ISV.jpg"
                                                    ElseIf strHinging = "AFFR" Then
                                                        strImage = "TS3 Sash Hrdw Right ISV.jpg"
                                                    ElseIf strHinging = "FAFR" Then
                                                        strImage = "TS3 Sash Hrdw FAF Right ISV.jpg"
                                                    ElseIf strHinging = "FAFL" Then
                                                        strImage = "TS3 Sash Hrdw FAF Left ISV.jpg"
                                                    End If
                                                End If
                                            ElseIf fNumberOfPanelsWide = 4 Then
                                                If strPerformance.Contains("Standard") Then
                                                    ' On a four-panel door a center sash takes the
                                                    ' opposite side's Secondary image: FAAFL gives
                                                    ' SecondaryRight and FAAFR gives SecondaryLeft.
                                                    ' Non-center sashes get the Primary image for their
                                                    ' own side.
                                                    If bIsCenterSash = True Then
                                                        If strHinging = "FAAFL" Then
                                                            strImage = "TS4 Sash Hrdw SecondaryRight ISV.jpg"
                                                        ElseIf strHinging = "FAAFR" Then
                                                            strImage = "TS4 Sash Hrdw SecondaryLeft ISV.jpg"
                                                        End If
                                                    Else
                                                        If strHinging = "FAAFL" Then
                                                            strImage = "TS4 Sash Hrdw Primary Left ISV.jpg"
                                                        ElseIf strHinging = "FAAFR" Then
                                                            strImage = "TS4 Sash Hrdw Primary Right ISV.jpg"
                                                        End If
                                                    End If
                                                End If
                                            End If 'Panels Wide

                                        ElseIf strModel.Contains("Europe") Then
                                            If fNumberOfPanelsWide = 2 Then
                                                'PKTS-895
                                                If strPerformance.Contains("Commercial") Or strPerformance.Contains("High Performance") Then
                                                    If strHinging = "AF" Then
                                                        strImage = "TS Door Sash Hrdw Left ISV.jpg"
                                                    ElseIf strHinging = "FA" Then
                                                        strImage = "TS Door Sash Hrdw Right ISV.jpg"
                                                    End If
                                                ElseIf strPerformance.Contains("Impact") Then
                                                    If strHinging = "AF" Then
                                                        strImage = "TS Door Sash Hrdw Left Impact ISV.jpg"
                                                    ElseIf strHinging = "FA" Then
                                                        strImage = "TS Door Sash Hrdw Right Impact ISV.jpg"
                                                    End If
                                                End If 'Performance
                                            ElseIf fNumberOfPanelsWide = 3 Then

                                                ' European three- and four-panel doors repeat the
                                                ' North American Standard-only mappings exactly.
                                                If strPerformance.Contains("Standard") Then
                                                    If strHinging = "FFAL" Then
                                                        strImage = "TS3 Sash Hrdw Left ISV.jpg"
                                                    ElseIf strHinging = "AFFR" Then
                                                        strImage = "TS3 Sash Hrdw Right ISV.jpg"
                                                    ElseIf strHinging = "FAFR" Then
                                                        strImage = "TS3 Sash Hrdw FAF Right ISV.jpg"
                                                    ElseIf strHinging = "FAFL" Then
                                                        strImage = "TS3 Sash Hrdw FAF Left ISV.jpg"
                                                    End If
                                                End If

                                            ElseIf fNumberOfPanelsWide = 4 Then
                                                If strPerformance.Contains("Standard") Then
                                                    If bIsCenterSash = True Then
                                                        If strHinging = "FAAFL" Then
                                                            strImage = "TS4 Sash Hrdw SecondaryRight ISV.jpg"
                                                        ElseIf strHinging = "FAAFR" Then
                                                            strImage = "TS4 Sash Hrdw SecondaryLeft ISV.jpg"
                                                        End If
                                                    Else
                                                        If strHinging = "FAAFL" Then
                                                            strImage = "TS4 Sash Hrdw Primary Left ISV.jpg"
                                                        ElseIf strHinging = "FAAFR" Then
                                                            strImage = "TS4 Sash Hrdw Primary Right ISV.jpg"
                                                        End If
                                                    End If
                                                End If
                                            End If 'Panels Wide
                                        End If
                                End Select


                            End If  ' If strPartClassValue = "Hardware" Then
                        End If
                    Next

                    ' The image instruction goes onto the Sash Hardware child, not onto oAssembly,
                    ' and only when some branch set a name. strImage is declared once for all
                    ' children, so once set it stays set for any later Sash Hardware child.
                    If strImage <> "" Then
                        oFCM.Instructions.Add(New MultilevelBomInstruction("1126M Image", strImage))
                    End If
                End If
            Next
        End If

    End Sub
#End Region

End Class

' Three BOM-building steps for the BillOfMaterials partial class, each taking a VSACommon and
' adding assemblies, instructions, parts and routes to multilevel BOMs, with Common.Windows(0) as
' the anchor window. The first adds one loose sill reinforcement assembly to the group-level BOM
' when a pane in the sub mull group reaches the weight limit. The second walks every qualifying
' window's BOMs, adding route codes and then lead-time instructions for each routed workstation
' through the library function, followed by printing, production, location and glass instructions,
' and finally builds, marks and filters glass assemblies. The third handles vinyl units: under the
' window's "Unit" BOM it builds a loose component assembly from question answers, adds one custom
' part and sets routes by series. Instructions are looked up by name, so later steps depend on
' earlier ones having added them.
Imports WeltaRia.PKLibrary.LibraryExtensions
Imports TormeVex

Partial Public Class BillOfMaterials : Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Adds at most one sill reinforcement assembly per call, to Common.MultiLevelBOM rather than
    ''' to a window BOM. Quantity is the group's mull box width divided by the 72 inch stock length,
    ''' rounded up at precision 1, so a width of 144 gives exactly 2 pieces and a width of 100 gives
    ''' about 1.39 before rounding up.
    ''' </summary>
    Private Sub AllocateSillReinforcementForHeavyGlass(ByVal Common As VSACommon)

        ' this function will check the weight of the glass on the first window in a sub mull group

        Const AllocationWeight As Single = 300.0F

        ' Starts False and is only ever set True, so one heavy pane anywhere in the group is
        ' enough to trigger the allocation.
        Dim RequiresReinforcement As Boolean = False
        Dim Instructions As MultilevelBomInstructionList
        Dim SillReinforcement As MultilevelBom
        Dim AnSMGWindow As AWindow
        Dim AnFGWindow As AWindow
        Dim GlassWeight As Single

        ' make sure that the window represents a left most window in the sub mull group
        Dim SMG As MullHelpers.SubMullGroup
        SMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' "Is" compares references, so the method continues only when the first window of the call
        ' is the same object the group lists first; this limits the allocation to one per sub mull
        ' group.
        If Not SMG.WIDs(0) Is Common.Windows(0) Then Return

        For Each AnSMGWindow In SMG.WIDs
            ' determine if each the SMG windows have glass that exceeds the allocation weight
            If (CC_IsVistaLuxe(AnSMGWindow) And CC_IsWindow(AnSMGWindow) And Not CC_IsWindowWithFloorSill(AnSMGWindow) And CC_IsCompleteUnit(AnSMGWindow)) AndAlso (AnSMGWindow.StartX = 0) Then
                For Each AnFGWindow In AnSMGWindow.SubUnits
                    ' Sub-units are matched by a case-sensitive substring, so any sub-unit name
                    ' containing "Glass" is weighed.
                    If AnFGWindow.SubUnitName.Contains("Glass") Then
                        GlassWeight = CustomValue("CalculateGlassWeight", Nothing, AnFGWindow)
                        ' The comparison is inclusive, so a pane weighing exactly 300 already
                        ' requires reinforcement.
                        If GlassWeight >= AllocationWeight Then RequiresReinforcement = True
                    End If
                Next
            End If
        Next

        If RequiresReinforcement Then
            ' check the glass weight of the SMG at the right most Window (note: The SMG could be all picture windows
            ' or the SMG could be an operator window with no glass (hole) at the end unit or a hole at the end unit.

            SillReinforcement = New MultilevelBom("Sill Reinforcement", 1)
            Common.MultiLevelBOM.Add(SillReinforcement)
            Instructions = New MultilevelBomInstructionList
            ' Profile and both lengths are fixed at 72, the same figure used as the divisor for
            ' the quantity below.
            Instructions.Add(New MultilevelBomInstruction("Profile", "B9016"))
            Instructions.Add(New MultilevelBomInstruction("Cut Length", "72"))
            Instructions.Add(New MultilevelBomInstruction("Part Length", "72"))
            Instructions.Add(New MultilevelBomInstruction("Loose Sill Reinforcement", "Yes"))
            Dim NumberOfAssemblyStrike As Single = GeneralMath.Round(CustomValue("CalculateSMGMullBoxWidth", Common, Common.Windows(0)) / 72, 1, GeneralMath.RoundDirection.Up)  ' convert inches the length of AS
            ' The computed piece count becomes the part quantity, and the question list holds a
            ' single Nothing entry.
            Me.CreatePartByLookup(SillReinforcement, "Hardware", "B9016", "5177970", "Sill Reinforcement", NumberOfAssemblyStrike, "", "Sill Reinforcement", "", Instructions, New QuestionList(New Object() {Nothing}))

        End If


    End Sub
    ''' <summary>
    ''' Processes only windows that pass CC_IsVistaLuxeAL, and every BOM of each such window. Inside
    ''' With Me the leading-dot calls are this class's own members, and the step order matters:
    ''' route codes come before the lead-time calls, and glass assemblies are created and marked
    ''' before the filter runs.
    ''' </summary>
    Private Sub VistaLuxeALBOM(ByVal Common As VSACommon)

        With Me
            Dim WW As VSAWrapping = Common.Windows(0).ParentWrapping
            ' Read once from the first window's parent wrapping, so the display answer applies to
            ' every window handled below.
            Dim AMessage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(WW, "Casing-Jambs-Trim", "Display Unit", True)
            Dim SeriesName As String = Common.Windows(0).SeriesName
            Dim AWindow As AWindow
            Dim WindowReleasingView As String
            Dim Instruction As MultilevelBomInstruction
            Dim RootBOMInstructions As Object()
            Dim ABOM As MultilevelBom
            Dim Routes As ArrayList
            Dim FSC As String
            Dim Manufacture As String
            Dim GlassTypes As String
            Dim ProductType As String
            Dim ALocation As String
            Dim GlassBOMList As MultilevelBomList
            Dim ASubUnit As Window
            Dim GlassGroup As MultilevelBom
            Dim ProductSequenceCode As String
            Dim UnitLocationName As String
            Dim UnitLocationID As String

            For Each AWindow In Common.Windows
                If CC_IsVistaLuxeAL(AWindow) Then
                    WindowReleasingView = "2197W - VistaLuxe AL Releasing View"
                    For Each ABOM In AWindow.MultiLevelBOM
                        Routes = ABOM.Routing
                        ' Route codes are added to the BOM's own Routing list, which the
                        ' workstation loop below then enumerates.
                        BOM_AddRouteCodes(Routes, "Bradedor VistaLuxe AL Master", 1000176, False, Nothing)
                        .AddNewAssembyInstruction(ABOM, "1016W - Shipping Label", WindowReleasingView)
                        ' Only these two exact answers add the display route; any other answer,
                        ' including an empty one, adds none.
                        If AMessage = "Tabletop Display" Or AMessage = "Wall Display" Then
                            BOM_AddRouteCodes(Routes, "Bradedor Displays", 146, False, Nothing)
                        End If
                        ' New Object(3) gives four slots, indices 0 to 3; slot 3 is overwritten
                        ' for each workstation, so every library call gets the same common, window
                        ' and BOM with a different workstation description.
                        RootBOMInstructions = New Object(3) {}
                        RootBOMInstructions(0) = Common
                        RootBOMInstructions(1) = AWindow
                        RootBOMInstructions(2) = ABOM
                        For Each aws As Scheduling.Workstation In Routes
                            RootBOMInstructions(3) = aws.Description
                            .LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", RootBOMInstructions)
                        Next

                        ' add the Marketing, FSC, & Prop 65 Instruction...
                        FSC = ""
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(AWindow, "Species-Finish-Color", "FSC Unit", True) = "Yes" Then
                            FSC = ", FSC"
                        End If
                        FSC = FSC & ", Proposition 65 Warning"
                        ' Builds the printed list without a leading separator: with FSC answered
                        ' "Yes" the text becomes ", FSC, Proposition 65 Warning" and then "FSC,
                        ' Proposition 65 Warning"; otherwise it is just "Proposition 65 Warning".
                        If FSC.StartsWith(", ") Then FSC = FSC.Remove(0, 2)
                        Instruction = New MultilevelBomInstruction("1007K - FSC, Marketing, Miscellaneous Information", "For Printing: " & FSC)
                        ABOM.Instructions.Add(Instruction)

                        Manufacture = ""
                        ' Replaced by a two-element argument list for the production line lookup.
                        RootBOMInstructions = New Object() {AWindow, "Unit"}
                        ' One lookup result supplies both the Production Line and the Work Center
                        ' instructions.
                        Manufacture = .LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", RootBOMInstructions)
                        .AddNewAssembyInstruction(ABOM, "Production Line", Manufacture)
                        .AddNewAssembyInstruction(ABOM, "Work Center", Manufacture)

                        ' Add the VRL Stuff
                        ProductSequenceCode = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", Common, AWindow)
                        .AddNewAssembyInstruction(ABOM, "Product Sequence", ProductSequenceCode)

                        ProductType = CSSharedFunctions.CustomString("ReturnCreatedProductType", Nothing, AWindow)
                        .AddNewAssembyInstruction(ABOM, "Product Type", ProductType)

                        ' The same helper supplies both location instructions, selected by the key
                        ' "Location ID" or "Location Name".
                        UnitLocationID = BOM_GetUnitLocationDescription(Common, AWindow, ABOM, "Location ID")
                        .AddNewAssembyInstruction(ABOM, "Unit Location ID", UnitLocationID)
                        UnitLocationName = BOM_GetUnitLocationDescription(Common, AWindow, ABOM, "Location Name")
                        .AddNewAssembyInstruction(ABOM, "Unit Location", UnitLocationName)

                        .AddNewAssembyInstruction(ABOM, "Releasing View", WindowReleasingView)

                        GlassTypes = ""
                        For Each ASubUnit In AWindow.SubUnits
                            If ASubUnit.SubUnitName.Contains("Glass") Then
                                ALocation = GetQuestionCurrentBackEndValue(ASubUnit, "Glass", "Glass Type", True)
                                GlassTypes = GlassTypes & ALocation & ", "
                            End If
                        Next
                        ' Trims the trailing separator, so glass types A and B become "A, B"; a
                        ' window with no glass sub-units still gets a Glass Type instruction with
                        ' an empty value.
                        If GlassTypes.EndsWith(", ") Then GlassTypes = GlassTypes.Remove(GlassTypes.Length - 2, 2)
                        .AddNewAssembyInstruction(ABOM, "Glass Type", GlassTypes)

                        GlassBOMList = New MultilevelBomList
                        ' Glass assemblies are created first, so the loop below can find and mark
                        ' the "Glass" children before AFilterBOMAssemblies runs on the same BOM.
                        .CreateGlassAssemblies(AWindow, ABOM, GlassBOMList)
                        .AddSpecialOrderAssemblyInstructions(ABOM)
                        ' Checks the BOM's child assemblies by exact name, unlike the substring
                        ' tests used on sub-unit names.
                        For Each GlassGroup In ABOM
                            If GlassGroup.Name = "Glass" Then
                                GlassGroup.Instructions.Add(New MultilevelBomInstruction("RemoveAssembly", "Yes"))
                            End If
                        Next
                        .AFilterBOMAssemblies(ABOM)

                    Next
                End If
            Next

        End With

    End Sub
    ''' <summary>
    ''' Runs only when the first window is vinyl and its first BOM is named "Unit"; otherwise it
    ''' returns without changes. The unit BOM receives the question-derived instructions, and these
    ''' are then copied onto a new loose component child, which carries the single custom part and
    ''' its own routing.
    ''' </summary>
    Private Sub OtherMilenixPartBOM_Vinyl(ByVal Common As VSACommon)

        If Not CC_IsVinyl(Common.Windows(0)) Then Exit Sub
        Dim DoOptimization As Boolean
        Dim SeriesName As String = Common.Windows(0).SeriesName
        DoOptimization = CC_IsUserOnDevServer(Common.Windows(0))
        Dim aBomPart As MultilevelBomPart
        Dim LooseComponentParts As MultilevelBom
        Dim ParentBom As MultilevelBom
        Dim RootBOMInstructions As Object()
        Dim BaseLoosePartRoutes As ArrayList, Routes As ArrayList
        Dim ABOM As MultilevelBom
        Dim Value As String
        Dim Quantity As String
        Dim GroupBackendName As QuestionGroup
        Dim zzz As Question
        Dim CurrentAnswerString As String
        Dim Converted1 As String
        Dim Converted2 As String
        Dim sMooseLabelText As String
        Dim AMultilevelBOMInstruction As MultilevelBomInstruction

        ' I specifically set this up to retrieve the UNIT BOM, since the loose component parts are linked to it.
        If Not Common.Windows(0) Is Nothing AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 Then
            ' Only a first BOM named exactly "Unit" is used as the parent; any other name skips
            ' the whole method body.
            If ((Common.Windows(0).MultiLevelBOM(0).Name = "Unit")) Then
                ParentBom = Common.Windows(0).MultiLevelBOM(0)
                LooseComponentParts = New MultilevelBom("Loose Component Parts", 1)
                LooseComponentParts.Description = "Component Parts"
                ' The loose component assembly becomes a child of the unit BOM, so it sits one
                ' level below the instructions added to ParentBom.
                ParentBom.Add(LooseComponentParts)

                ' add the common info instructions
                ABOM = New MultilevelBom("Common Instructions", 1)
                ABOM.Description = "Common Instructions"
                AddNewAssembyInstruction(ABOM, "Assembly Description", "Common Instructions")
                AddNewAssembyInstruction(ABOM, "Production Line", "Loose Components Parts")
                AddNewAssembyInstruction(ABOM, "Mac-Pac Order Base Line Number", "N/A")
                AddNewAssembyInstruction(ABOM, "Loose", "Order Loose")
                ' Two series get a shipping schedule, one series gets neither instruction here,
                ' and every other series gets a shipping label.
                If Common.Windows(0).SeriesName = "Latitude Series" Or Common.Windows(0).SeriesName = "Windquest Series" Then
                    AddNewAssembyInstruction(ABOM, "1025M - Shipping Schedule", "Loose Components Parts")
                Else
                    If Common.Windows(0).SeriesName = "Forgent Series" Then

                    Else
                        AddNewAssembyInstruction(ABOM, "1016W - Shipping Label", "Loose Components Parts")
                    End If
                End If
                Common.MultiLevelBOM.Add(ABOM)

                ' That one series receives its shipping schedule, QA schedule and shipping label
                ' here, after the assembly is already in Common.MultiLevelBOM.
                If Common.Windows(0).SeriesName = "Forgent Series" Then
                    AddNewAssembyInstruction(ABOM, "1025M - Shipping Schedule", "Forgent Other Milenix Part")
                    AddNewAssembyInstruction(ABOM, "1070M - Quality Assurance Schedule", "Forgent Other Milenix Part")
                    AddNewAssembyInstruction(ABOM, "1016M - Shipping Label", "Loose Components Parts")
                End If


                ' add the Master Scheduling Note instruction here for Milenix Inventory
                AddNewAssembyInstruction(ParentBom, "Manawa Master Scheduling Note", "N/A")
                AddNewAssembyInstruction(ParentBom, "Product", "Other Milenix Part")
                AddNewAssembyInstruction(ParentBom, "Work Center", "Loose Component Parts")
                AddNewAssembyInstruction(ParentBom, "Series", Common.Windows(0).SeriesName.ToString)
                AddNewAssembyInstruction(ParentBom, "Product Sequence", "Shipping")

                ' all of the Estimating Variables are wanted on each of the 4 other milenix parts...
                For Each GroupBackendName In Common.Windows(0).QuestionGroups
                    ' Visits every question in every group of the first window, writing
                    ' instructions to the unit BOM under the question's display name.
                    For Each zzz In GroupBackendName.Questions

                        ' Outside "Internal Use", only visible questions are written; inside it,
                        ' hidden questions are written too. Answered questions use the answer's
                        ' display name, while unanswered ones fall back to the string or float
                        ' value by question type.
                        If GroupBackendName.BackendName <> "Internal Use" Then
                            If Not zzz.CurrentAnswer Is Nothing And zzz.Visible Then
                                'Begin case 829036 
                                AddNewAssembyInstruction(ParentBom, zzz.DisplayName, zzz.CurrentAnswer.DisplayName)

                                'End case 829036 
                                If CC_IsFieldService(Common.Windows(0)) And GroupBackendName.BackendName <> "Component Parts" Then
                                    ' For field service units, a question of the same backend name
                                    ' is also read from the "Component Parts" group; when that
                                    ' value is non-empty and differs from the backend name, a
                                    ' second instruction with the same display name is added.
                                    CurrentAnswerString = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", zzz.BackendName, True)
                                    If CurrentAnswerString <> "" And CurrentAnswerString <> zzz.BackendName Then
                                        AddNewAssembyInstruction(ParentBom, zzz.DisplayName, CurrentAnswerString)
                                    End If
                                End If
                            ElseIf zzz.Visible And zzz.QuestionType = QuestionTypes.Alphanumeric Then
                                AddNewAssembyInstruction(ParentBom, zzz.DisplayName, zzz.CurrentStringValue)
                            ElseIf zzz.Visible And zzz.QuestionType = QuestionTypes.Numeric Then
                                AddNewAssembyInstruction(ParentBom, zzz.DisplayName, zzz.CurrentFloatValue)
                                ' Numeric values are also written as a fraction to the nearest
                                ' 0.015625 (1/64) inch with a trailing inch mark, except for
                                ' display names containing "(Days)".
                                If IsNumeric(zzz.CurrentFloatValue) And Not zzz.DisplayName.Contains("(Days)") Then
                                    Converted1 = GeneralMath.ConvertDecimalToFraction(zzz.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Nearest) & """"
                                    AddNewAssembyInstruction(ParentBom, zzz.DisplayName & " (Fractional Inches)", Converted1)
                                End If
                            End If
                        ElseIf GroupBackendName.BackendName = "Internal Use" Then    ' Since variables hidden and within " ... still need to add to BOM for Stooges stuff and costing...
                            If Not zzz.CurrentAnswer Is Nothing Then
                                AddNewAssembyInstruction(ParentBom, zzz.DisplayName, zzz.CurrentAnswer.DisplayName)
                                'this is to put something on the BOMs for hidden group "Internal Use", so the BOM ties out for Stooges...
                            ElseIf zzz.QuestionType = QuestionTypes.Alphanumeric Then
                                sMooseLabelText = zzz.DisplayName
                                ' In the hidden group, empty strings are skipped; the visible
                                ' branch above writes them even when empty.
                                If zzz.CurrentStringValue <> "" Then
                                    AddNewAssembyInstruction(ParentBom, zzz.DisplayName, zzz.CurrentStringValue)
                                End If
                            ElseIf zzz.QuestionType = QuestionTypes.Numeric Then
                                AddNewAssembyInstruction(ParentBom, zzz.DisplayName, zzz.CurrentFloatValue)
                                ' Unlike the visible branch, this adds the fractional-inch form
                                ' even for "(Days)" questions.
                                If IsNumeric(zzz.CurrentFloatValue) Then
                                    Converted2 = GeneralMath.ConvertDecimalToFraction(zzz.CurrentFloatValue, 0.015625, GeneralMath.RoundDirection.Nearest) & """"
                                    AddNewAssembyInstruction(ParentBom, zzz.DisplayName & " (Fractional Inches)", Converted2)
                                End If
                            End If
                        End If

                    Next
                Next

                Value = Common.CommentRoomField.ToString
                ' The room comment becomes a Label instruction unless it is empty or "None
                ' Assigned".
                If Value <> "None Assigned" And Value <> "" Then
                    AddNewAssembyInstruction(ParentBom, "Label", Value)
                End If


                ' Copies every unit BOM instruction present at this point onto the loose assembly,
                ' so the Quantity, Part Description and Part Number lookups below can see the
                ' question answers; instructions added to ParentBom later are not copied.
                For Each AMultilevelBOMInstruction In ParentBom.Instructions
                    LooseComponentParts.Instructions.Add(AMultilevelBOMInstruction)
                Next

                ' Quantity defaults to "1" when no Quantity instruction exists or it is empty;
                ' CSng raises InvalidCastException if the text is not numeric.
                Quantity = "1"
                If ((Not LooseComponentParts.Instructions("Quantity") Is Nothing) AndAlso (LooseComponentParts.Instructions("Quantity").Value.Length > 0)) Then
                    Quantity = LooseComponentParts.Instructions("Quantity").Value
                End If
                aBomPart = New MultilevelBomPart("Custom", CSng(Quantity))
                ' The description is taken whenever the instruction exists, even if empty, while
                ' the part ID is only replaced by a non-empty part number.
                If Not LooseComponentParts.Instructions("Part Description") Is Nothing Then
                    aBomPart.Description = LooseComponentParts.Instructions("Part Description").Value
                End If
                If (Not LooseComponentParts.Instructions("Part Number") Is Nothing) AndAlso LooseComponentParts.Instructions("Part Number").Value.Length > 0 Then
                    aBomPart.ID = LooseComponentParts.Instructions("Part Number").Value
                End If
                ' Add Part Instructions Here
                AddNewPartInstruction(aBomPart, "Quantity", Quantity)
                AddNewPartInstruction(aBomPart, "Part Type", "Loose Component Part")
                LooseComponentParts.Parts.Add(aBomPart)


                BaseLoosePartRoutes = ParentBom.Routing
                ' Two series use the second loose route and also run the packaging helper; every
                ' other series gets the sub-assembly route.
                If SeriesName <> "Teutonic Series" And SeriesName <> "Forgent Series" Then
                    BOM_AddRouteCodes(BaseLoosePartRoutes, "Manawa Loose Sub Assemblies", 68, False, Nothing)
                Else
                    BOM_AddRouteCodes(BaseLoosePartRoutes, "Manawa Loose 2", 182, False, Nothing)
                    AddComponentPartPackagingScheduleAndRoutings_Vinyl(Common)   ' NEW
                End If

                ' Four slots again; the same array is reused for the loose assembly below, with
                ' slot 2 switched to LooseComponentParts.
                RootBOMInstructions = New Object(3) {}
                RootBOMInstructions(0) = Common
                RootBOMInstructions(1) = Common.Windows(0)
                RootBOMInstructions(2) = ParentBom
                For Each aws As Scheduling.Workstation In BaseLoosePartRoutes
                    RootBOMInstructions(3) = aws.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", RootBOMInstructions)
                Next

                Routes = LooseComponentParts.Routing
                If SeriesName <> "Teutonic Series" And SeriesName <> "Forgent Series" Then
                    ' This runs after the lead-time calls for ParentBom, so a numeric "Part Lead
                    ' Time (Days)" overwrites the sub-assembly lead-time value those calls may
                    ' have set; both instructions must exist.
                    If Not ParentBom.Instructions("Leadtime Manawa Loose Sub Assemblies") Is Nothing And Not ParentBom.Instructions("Part Lead Time (Days)") Is Nothing Then
                        If IsNumeric(ParentBom.Instructions("Part Lead Time (Days)").Value) Then
                            ParentBom.Instructions("Leadtime Manawa Loose Sub Assemblies").Value = ParentBom.Instructions("Part Lead Time (Days)").Value
                        End If
                    End If
                    BOM_AddRouteCodes(Routes, "Manawa Loose", 62, False, Nothing)
                Else
                    BOM_AddRouteCodes(Routes, "Manawa Loose 2", 182, False, Nothing)
                    AddComponentPartPackagingScheduleAndRoutings_Vinyl(Common)   ' NEW
                End If

                RootBOMInstructions(0) = Common
                RootBOMInstructions(1) = Common.Windows(0)
                RootBOMInstructions(2) = LooseComponentParts
                For Each aws As Scheduling.Workstation In Routes
                    RootBOMInstructions(3) = aws.Description
                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", RootBOMInstructions)
                Next

                ' Same override for the loose assembly's lead time, applied after its routing
                ' calls and only when both instructions exist and the part lead time is numeric.
                If Not LooseComponentParts.Instructions("Leadtime Manawa Loose") Is Nothing And Not LooseComponentParts.Instructions("Part Lead Time (Days)") Is Nothing Then
                    If IsNumeric(LooseComponentParts.Instructions("Part Lead Time (Days)").Value) Then
                        LooseComponentParts.Instructions("Leadtime Manawa Loose").Value = LooseComponentParts.Instructions("Part Lead Time (Days)").Value
                    End If
                End If

                ' ***** Case 366265 - July 21, 2010 - To all for the easiest way to know count of Milenix Parts
                ' So Item!=Manawa Loose;Manawa Loose Sub Assemblies is count of Milenix Parts Item!="Vinyl-Loose Patio Door and Components - ME, AL, KY", Standard="Vinyl-Loose Components", Plant="Manawa WI"
                AddNewAssembyInstruction(ABOM, "Work Order Type", "Other Milenix Item")

                ' Called last, once every assembly, part and instruction above exists, with Common
                ' passed as both arguments.
                WorkOrderDescriptions(Common, Common)
            End If
        End If

    End Sub

End Class

' Pulls the parts named by the unit's component-part answers out of the window bills of material
' and regroups them under one loose-parts assembly. ComponentPartsBOMFiltering_Wood reads the
' answers from window 0, builds a target part name, then walks the shared multilevel BOM and each
' window's own BOM. Lines whose component-part name instructions match the target are collected
' into the kit, a part with ID "MakeToOrderWoodPart" brings a copy of its whole assembly, and the
' scanned assemblies are tagged with one shared RemoveAssembly instruction. Afterwards it adds
' custom or placeholder lines, scales quantities by the kit quantity, attaches the kit to the
' matching unit and picks routing from flags set during collection. IndicatorEndsWithUnit decides
' which windows a numeric unit number refers to, both when filtering unit lines and when attaching
' the kit.
Imports TormeVex
Imports WeltaRia
Imports TormeVex.Scheduling

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials


#Region "ComponentPartsBOMFiltering_Wood"
    ''' <summary>
    ''' Common.Windows(0) must exist, since it is read first. Nothing changes unless the kind is
    ''' "Component Part Kit" or "Parts Only" and window 0 is not a stand-alone component-parts glass
    ''' order. The steps run in a fixed order, because later steps read flags and counts set by
    ''' earlier ones: build the target name, collect from Common.MultiLevelBOM, collect from each
    ''' window's BOM, add custom or placeholder lines, scale quantities, then attach the kit and set
    ''' routing.
    ''' </summary>
    Private Sub ComponentPartsBOMFiltering_Wood(ByVal Common As AVSACommon)
        ' Only "Component Part Kit" and "Parts Only" do any work below. "Parts Only" also skips
        ' copying routing to the kit, never gets the placeholder line, and forces the kit to be
        ' attached even when it is empty.
        Dim kind As String = ""
        ' Field-service orders keep the kind under "Replacement Item"; other orders keep it under
        ' "Unit Type". Both are in the "Unit" group of window 0.
        If CSSharedFunctions.CC_IsFieldService(Common.Windows(0)) Then
            kind = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Item", True)
        Else
            kind = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True)
        End If
        Dim model As String
        model = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", False)
        ' Only an exact model string match sets this. It later picks between two releasing views
        ' on the sliding-patio routing branch.
        Dim isForgentComplementaryPatio As Boolean = False
        If model = "Complementary Forgent - Wood" Then
            isForgentComplementaryPatio = True
        End If
        Dim addedAstragalMarginCovers As Boolean = False
        ' This runs after the answers are read but before any BOM is touched, so a stand-alone
        ' glass order leaves every BOM as it was.
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(Common.Windows(0)) Then Exit Sub
        Dim SMG As MullHelpers.SubMullGroup
        SMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' Any other kind, including an empty answer, skips the whole block, and the method returns
        ' without changes.
        If kind = "Component Part Kit" Or kind = "Parts Only" Then
            Dim LooseParts As MultilevelBom
            ' Every collected part and copied assembly is added to this kit assembly. It is
            ' attached to a unit only at the end, and only if it holds direct parts or the kind is
            ' "Parts Only".
            LooseParts = New MultilevelBom("Loose Component Parts", 1)
            LooseParts.Description = "Component Parts"
            Dim RemoveAssemblyInstruction As MultilevelBomInstruction
            ' One instruction object is created here and added to every assembly the filter marks,
            ' so all marked assemblies share it. The kit's instruction copy step skips anything
            ' named "RemoveAssembly", so the kit itself is never marked this way.
            RemoveAssemblyInstruction = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
            Dim ComponentPartName As String
            Dim ComponentPartType As String
            Dim ReplacementComponentPart As String
            Dim WhichPiece As String
            Dim SubUnitName As String
            Dim ComponentPartUnit As String
            ' Each answer is read from window 0 first. The blocks below fill gaps by scanning
            ' every window in order and keeping the first non-empty value.
            ComponentPartName = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part", True)
            ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Type", True)
            ' The type may be stored under the replacement question instead, so that one is used
            ' when the plain type answer is empty.
            If ComponentPartType = "" Then
                ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part Type", True)
            End If
            ReplacementComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part", True)
            WhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Which Piece", True)
            ' The scan includes window 0 again. If no window answers, WhichPiece stays empty, and
            ' the orientation filter in the unit scan then adds no stop or bead lines.
            If WhichPiece = "" Then
                For Each w As AWindow In Common.Windows
                    WhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Which Piece", True)
                    If WhichPiece.Length > 0 Then Exit For
                Next
            End If
            ' SubUnitName becomes the last suffix of the target name. ComponentPartUnit, when
            ' numeric, limits both collection and attachment to windows whose visual indicator
            ' ends with that number.
            SubUnitName = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Sub Unit", True)
            ComponentPartUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "For Which Unit", True)
            If ComponentPartType = "" Then
                ComponentPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part Type", True)
            End If
            ' The name and the replacement part are filled from other windows the same way as
            ' WhichPiece. The type is only ever read from window 0, through its two questions.
            If ComponentPartName = "" Then
                For Each w As AWindow In Common.Windows
                    ComponentPartName = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Component Part", True)
                    If ComponentPartName.Length > 0 Then Exit For
                Next
            End If
            If ReplacementComponentPart = "" Then
                For Each w As AWindow In Common.Windows
                    ReplacementComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Replacement Component Part", True)
                    If ReplacementComponentPart.Length > 0 Then Exit For
                Next
            End If
            ' The replacement answer is used only when no window gave a plain component part name.
            ' If both are empty, the type becomes the name on the next step.
            If ReplacementComponentPart.Length > 0 And ComponentPartName.Length = 0 Then
                ComponentPartName = ReplacementComponentPart
            End If
            If ComponentPartName = "" Then ComponentPartName = ComponentPartType
            Dim CPNameCheck As String
            CPNameCheck = ComponentPartName
            ' "Bead for All" is replaced by the type. With type "Glazing Bead" the target becomes
            ' "Glazing Bead", so the glazing-bead description test in the unit scan applies to it.
            If ComponentPartName = "Bead for All" Then ComponentPartName = ComponentPartType
            If ComponentPartType = "Exterior Casing/Accessories" Or _
            ComponentPartType = "Interior Casing/Accessories" Or _
            ComponentPartType = "Extension Jambs" Then
                ComponentPartName = ComponentPartName & "-" & WhichPiece
            End If
            ' Suffixes are joined with "-". For example, name "Sash Bead" with piece "Head" and
            ' sub unit "Upper" becomes "Sash Bead-Head-Upper". "Stationary Sill Filler" never
            ' takes the piece suffix, only the sub-unit one.
            If WhichPiece <> "" And (ComponentPartName <> "Stationary Sill Filler") Then
                ComponentPartName = ComponentPartName & "-" & WhichPiece
            End If
            If SubUnitName <> "" Then
                ComponentPartName = ComponentPartName & "-" & SubUnitName
            End If
            ' These two types replace the whole built name, which drops the piece and sub-unit
            ' suffixes. For them, the piece is chosen later through the Part Orientation check in
            ' the unit scan.
            If ComponentPartType = "Stops/Operator Cover" Then
                ComponentPartName = "Stops/Operator Cover"
            End If
            If ComponentPartType = "Stops" Then
                ComponentPartName = "Stops"
            End If

            ' Casing, extension jamb and PDL Kit types are left out of this filter entirely. Only
            ' other types collect parts, mark assemblies and attach a kit.
            Select Case ComponentPartType
                Case "Exterior Casing/Accessories"
                    'already done during building of subassmbly structure
                Case "Interior Casing/Accessories"
                Case "Extension Jambs"
                Case "PDL Kit"
                Case Else
                    Dim Slide As Boolean
                    ' These three flags steer the end of the method. If any of them is true, the
                    ' plain loose sequence, the work center and the routing clearing are skipped
                    ' and a fixed route is added instead. AddAstragal comes from saddle-like
                    ' parts, and IsRadiusOrDirectSetPatio from any collected part that carries a
                    ' Radius instruction.
                    Dim AddAstragal As Boolean = False
                    Dim IsRadiusOrDirectSetPatio As Boolean = False
                    Slide = CSSharedFunctions.CC_IsSlidingDoor(Common.Windows(0))
                    ' This is true only for a sliding door whose target is exactly "Panel
                    ' Astragal" or "Astragal Margin Cover". Any suffix added above makes it false.
                    Dim AddPanelAstragalOnly As Boolean = Slide And (ComponentPartName = "Panel Astragal" Or ComponentPartName = "Astragal Margin Cover")
                    'copy any obsolete instructions to top level of bommodel
                    For Each ParentAssembly As MultilevelBom In Common.MultiLevelBOM
                        ' The first pass covers parts sitting directly on each top-level assembly
                        ' of the shared BOM. A part matches when any of its five "Component Part
                        ' Name" slots equals the target, and each slot is null-checked before its
                        ' value is read.
                        For Each ComponentPart As MultilevelBomPart In ParentAssembly.Parts
                            If (Not ComponentPart.Instructions("Component Part Name") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name").Value = ComponentPartName) Or
                            (Not ComponentPart.Instructions("Component Part Name 2") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 2").Value = ComponentPartName) Or
                            (Not ComponentPart.Instructions("Component Part Name 3") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 3").Value = ComponentPartName) Or
                            (Not ComponentPart.Instructions("Component Part Name 4") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 4").Value = ComponentPartName) Or
                            (Not ComponentPart.Instructions("Component Part Name 5") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 5").Value = ComponentPartName) Then
                                LooseParts.Parts.Add(ComponentPart)
                            Else
                                ' In VB, And binds tighter than Or. The inner test therefore reads
                                ' as (parent name equals the type) Or (parent is interior casing
                                ' And type is extension jambs), and either case also needs the
                                ' "Radius Piece Only" piece. Only parts with a Radius instruction
                                ' are then taken.
                                If (ParentAssembly.Name = ComponentPartType Or ParentAssembly.Name = "Interior Casing/Accessories" And ComponentPartType = "Extension Jambs") And _
                                WhichPiece = "Radius Piece Only" Then
                                    If Not ComponentPart.Instructions("Radius") Is Nothing Then
                                        LooseParts.Parts.Add(ComponentPart)
                                    End If
                                End If
                            End If
                        Next
                        ' This is the second level, each child assembly of the parent. Matching
                        ' parts are collected the same way, and afterwards the child and its
                        ' nested assemblies are marked with RemoveAssembly whether or not anything
                        ' matched.
                        For Each Assembly As MultilevelBom In ParentAssembly
                            For Each ComponentPart As MultilevelBomPart In Assembly.Parts
                                If (Not ComponentPart.Instructions("Component Part Name") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 2") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 2").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 3") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 3").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 4") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 4").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 5") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 5").Value = ComponentPartName) Then
                                    ' A part with ID "MakeToOrderWoodPart" is not taken on its
                                    ' own. Instead, the assembly holding it is copied into the
                                    ' kit, with its child and grandchild assemblies copied and
                                    ' nested under the copy. Each such matching part in the same
                                    ' assembly adds another copy.
                                    If ComponentPart.ID <> "MakeToOrderWoodPart" Then
                                        LooseParts.Parts.Add(ComponentPart)
                                    Else
                                        Dim NewAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, Assembly, True, True)
                                        LooseParts.Add(NewAssembly1)
                                        For Each subAssembly As MultilevelBom In Assembly
                                            Dim NewsubAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, subAssembly, True, True)
                                            NewAssembly1.Add(NewsubAssembly1)
                                            For Each ComponentPart1 As MultilevelBom In subAssembly
                                                Dim NewComponentPart1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, ComponentPart1, True, True)
                                                NewsubAssembly1.Add(NewComponentPart1)
                                            Next
                                        Next
                                    End If
                                ElseIf ComponentPartName = "Exterior Casing/Accessories-Complete Set-Complete Set" And Not ComponentPart.Instructions("Component Part Name") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name").Value.StartsWith("Exterior Casing") Then
                                    If ComponentPart.ID <> "MakeToOrderWoodPart" Then
                                        LooseParts.Parts.Add(ComponentPart)
                                    Else
                                        Dim NewAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, Assembly, True, True)
                                        LooseParts.Add(NewAssembly1)
                                        For Each subAssembly As MultilevelBom In Assembly
                                            Dim NewsubAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, subAssembly, True, True)
                                            NewAssembly1.Add(NewsubAssembly1)
                                            For Each ComponentPart1 As MultilevelBom In subAssembly
                                                Dim NewComponentPart1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, ComponentPart1, True, True)
                                                NewsubAssembly1.Add(NewComponentPart1)
                                            Next
                                        Next
                                    End If
                                End If
                            Next
                            ' Marking happens after the part loop, so matches are collected before
                            ' the assembly is flagged.
                            Assembly.Instructions.Add(RemoveAssemblyInstruction)
                            AddAssembyInstructionToAllSubassemblies(Assembly, RemoveAssemblyInstruction)
                        Next
                        ' The parent named "Parent Window Assembly Instructions" is kept. Every
                        ' other top-level parent is marked with RemoveAssembly along with its
                        ' descendants, and gives its routing and instructions to the kit.
                        If ParentAssembly.Name <> "Parent Window Assembly Instructions" Then
                            ParentAssembly.Instructions.Add(RemoveAssemblyInstruction)
                            AddAssembyInstructionToAllSubassemblies(ParentAssembly, RemoveAssemblyInstruction)
                            ' Routing is copied only for kits, not for "Parts Only", and only once
                            ' the kit already holds direct parts. A parent scanned before the
                            ' first match therefore contributes no routing.
                            If kind <> "Parts Only" Then
                                'add any routing that were added
                                If LooseParts.Parts.Count > 0 Then
                                    For Each Workstation As Workstation In ParentAssembly.Routing
                                        LooseParts.Routing.Add(Workstation)
                                    Next
                                End If
                            End If
                            'add any intructions that were added
                            For Each AssemblyInstruction As MultilevelBomInstruction In ParentAssembly.Instructions
                                ' An instruction is copied only when the kit lacks one with that
                                ' name, so the first parent to supply a name wins. RemoveAssembly
                                ' is excluded, which keeps the kit from being marked for removal.
                                If LooseParts.Instructions(AssemblyInstruction.Name) Is Nothing _
                                AndAlso AssemblyInstruction.Name <> "RemoveAssembly" Then
                                    LooseParts.Instructions.Add(AssemblyInstruction)
                                End If
                            Next
                        Else
                            ' For the window-instructions parent, an existing Production Line
                            ' becomes "Loose " plus the type, for example "Loose Stops" for type
                            ' "Stops". The shipping label instruction is then set to the same
                            ' value, or created with it. If there is no Production Line, nothing
                            ' changes.
                            If Not ParentAssembly.Instructions("Production Line") Is Nothing Then
                                ParentAssembly.Instructions("Production Line").Value = "Loose " & ComponentPartType
                                If Not ParentAssembly.Instructions("1016W - Shipping Label") Is Nothing Then
                                    ParentAssembly.Instructions("1016W - Shipping Label").Value = ParentAssembly.Instructions("Production Line").Value
                                ElseIf ParentAssembly.Instructions("1016W - Shipping Label") Is Nothing Then
                                    AddNewAssembyInstruction(ParentAssembly, "1016W - Shipping Label", ParentAssembly.Instructions("Production Line").Value)
                                End If
                            End If
                        End If
                    Next
                    ' The second pass covers each window's own BOM, where the unit lines live. It
                    ' uses the same target name and the same shared RemoveAssembly instruction as
                    ' the first pass.
                    For i As Integer = 0 To Common.Windows.Count - 1
                        For Each UnitLineBom As MultilevelBom In Common.Windows(i).MultiLevelBOM
                            ' When For Which Unit is a number, every unit line of a window whose
                            ' indicator does not end with it is marked removed and skipped.
                            ' An indicator ending in "11" does not match "1".
                            If ComponentPartUnit.Length > 0 AndAlso IsNumeric(ComponentPartUnit) Then
                                If Not IndicatorEndsWithUnit(Common.Windows(i).VisualIndicator, ComponentPartUnit) Then
                                    UnitLineBom.Instructions.Add(RemoveAssemblyInstruction)
                                    AddAssembyInstructionToAllSubassemblies(UnitLineBom, RemoveAssemblyInstruction)
                                    ' After being marked, the unmatched unit line is passed to
                                    ' AFilterBOMAssemblies. The rest of the loop body, including
                                    ' part collection, is skipped for it.
                                    AFilterBOMAssemblies(UnitLineBom)
                                    Continue For
                                End If
                            End If
                            ' Parts directly on the unit line match by the five name slots only. A
                            ' part with ID "MakeToOrderWoodPart" brings a copy of the whole unit
                            ' line with two nested levels instead.
                            For Each ComponentPart As MultilevelBomPart In UnitLineBom.Parts
                                If (Not ComponentPart.Instructions("Component Part Name") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 2") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 2").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 3") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 3").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 4") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 4").Value = ComponentPartName) Or
                                (Not ComponentPart.Instructions("Component Part Name 5") Is Nothing AndAlso ComponentPart.Instructions("Component Part Name 5").Value = ComponentPartName) Then
                                    If ComponentPart.ID <> "MakeToOrderWoodPart" Then
                                        LooseParts.Parts.Add(ComponentPart)
                                    Else
                                        Dim NewUnitLineBom1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, UnitLineBom, True, True)
                                        LooseParts.Add(NewUnitLineBom1)
                                        For Each subAssembly As MultilevelBom In UnitLineBom
                                            Dim NewsubAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, subAssembly, True, True)
                                            NewUnitLineBom1.Add(NewsubAssembly1)
                                            For Each ComponentPart1 As MultilevelBom In subAssembly
                                                Dim NewComponentPart1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, ComponentPart1, True, True)
                                                NewsubAssembly1.Add(NewComponentPart1)
                                            Next
                                        Next
                                    End If
                                End If
                            Next
                            ' This flag is kept per unit line. Once it is set, the remaining
                            ' sub-assemblies of this unit line are not scanned for parts, but they
                            ' are still marked removed below. It is set by a stop or bead line at
                            ' this level, or by a glazing-bead line in a nested sub-assembly.
                            Dim FoundOne As Boolean = False
                            For Each UnitSubAssembly As MultilevelBom In UnitLineBom
                                If Not FoundOne Then
                                    Dim FirstAssemblyName As String = UnitSubAssembly.Name
                                    For Each ComponentPartLine As MultilevelBomPart In UnitSubAssembly.Parts
                                        If ComponentPartLine.Description.Contains("Stop") Then Dim junk = "" 'TrapThisOne
                                        ' Besides the five name slots, a line also matches when
                                        ' both its description and the target contain "Glazing
                                        ' Bead". A target such as "Glazing Bead-Head" therefore
                                        ' catches every bead line, whatever its name instructions
                                        ' say.
                                        If (Not ComponentPartLine.Instructions("Component Part Name") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name").Value = ComponentPartName) Or
                                        (Not ComponentPartLine.Instructions("Component Part Name 2") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 2").Value = ComponentPartName) Or
                                        (Not ComponentPartLine.Instructions("Component Part Name 3") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 3").Value = ComponentPartName) Or
                                        (Not ComponentPartLine.Instructions("Component Part Name 4") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 4").Value = ComponentPartName) Or
                                        (Not ComponentPartLine.Instructions("Component Part Name 5") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 5").Value = ComponentPartName) Or
                                        (ComponentPartLine.Description.Contains("Glazing Bead") And ComponentPartName.Contains("Glazing Bead")) Then
                                            'remove bead from steps in stop sets
                                            If (ComponentPartLine.Description.Contains("Glazing Bead") Or ComponentPartLine.Description.Contains("Stop") Or ComponentPartLine.Description.Contains("Operator Cover")) _
                                            And Not ComponentPartLine.Description.Contains("Weatherstrip") _
                                            And Not ComponentPartLine.Description.Contains("Stop Holder") _
                                            And Not ComponentPartLine.Description.Contains("Parting Stop") Then
                                                ' Stop-like lines pass through the piece filter
                                                ' below: those whose description has bead, stop or
                                                ' operator cover, but not weatherstrip, stop holder
                                                ' or parting stop. Other matching lines go to the
                                                ' Else branch.
                                                FoundOne = True ' we want stop divided at the master line
                                                'solid bottom stops compare to head, sill, left, right
                                                'stile stop compare to head, sill, left, right
                                                'rail stop compare to head, sill, left, right
                                                Dim DoneOne As Boolean = False
                                                ' The line's Part Orientation text is compared by
                                                ' substring. A value containing both "Head" and
                                                ' "Left" would pass Head, Left, Horizontal and
                                                ' Vertical alike.
                                                Dim ComponentPartOrientationValue As String = GetInstructionValues(ComponentPartLine.Instructions("Part Orientation"))
                                                ' "Complete Set" takes every stop line. "Horizontal"
                                                ' needs Head or Sill, and "Vertical" needs Left or
                                                ' Right. "Top" and "Bottom" are the same tests as
                                                ' "Head" and "Sill". "Radius Piece Only" needs a
                                                ' Radius instruction. Any other piece, including
                                                ' empty, matches nothing.
                                                Select Case WhichPiece
                                                    Case "Complete Set"
                                                        DoneOne = True
                                                    Case "Horizontal"
                                                        If ComponentPartOrientationValue.Contains("Head") Or ComponentPartOrientationValue.Contains("Sill") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Vertical"
                                                        If ComponentPartOrientationValue.Contains("Left") Or ComponentPartOrientationValue.Contains("Right") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Radius Piece Only"
                                                        If Not ComponentPartLine.Instructions("Radius") Is Nothing Then
                                                            DoneOne = True
                                                        End If

                                                    Case "Head"
                                                        If ComponentPartOrientationValue.Contains("Head") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Sill"
                                                        If ComponentPartOrientationValue.Contains("Sill") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Left"
                                                        If ComponentPartOrientationValue.Contains("Left") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Right"
                                                        If ComponentPartOrientationValue.Contains("Right") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Top"
                                                        If ComponentPartOrientationValue.Contains("Head") Then
                                                            DoneOne = True
                                                        End If
                                                    Case "Bottom"
                                                        If ComponentPartOrientationValue.Contains("Sill") Then
                                                            DoneOne = True
                                                        End If
                                                End Select
                                                ' A plain line is added directly. A line with ID
                                                ' "MakeToOrderWoodPart" brings a copy of its whole
                                                ' sub-assembly with two nested levels.
                                                If DoneOne Then
                                                    If ComponentPartLine.ID <> "MakeToOrderWoodPart" Then
                                                        LooseParts.Parts.Add(ComponentPartLine)
                                                    Else
                                                        Dim NewUnitSubAssembly As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, UnitSubAssembly, True, True)
                                                        LooseParts.Add(NewUnitSubAssembly)
                                                        For Each subAssembly As MultilevelBom In UnitSubAssembly
                                                            Dim NewsubAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, subAssembly, True, True)
                                                            NewUnitSubAssembly.Add(NewsubAssembly1)
                                                            For Each ComponentPart1 As MultilevelBom In subAssembly
                                                                Dim NewComponentPart1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, ComponentPart1, True, True)
                                                                NewsubAssembly1.Add(NewComponentPart1)
                                                            Next
                                                        Next
                                                    End If

                                                End If
                                            Else

                                                ' Non-stop matches are taken whole, except when the
                                                ' target is a frame weatherstrip, which is narrowed
                                                ' by profile.
                                                If Not ComponentPartName.StartsWith("Frame Weatherstrip") Then
                                                    If ComponentPartLine.ID <> "MakeToOrderWoodPart" Then
                                                        LooseParts.Parts.Add(ComponentPartLine)
                                                    Else
                                                        Dim NewUnitSubAssembly As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, UnitSubAssembly, True, True)
                                                        LooseParts.Add(NewUnitSubAssembly)
                                                        For Each subAssembly As MultilevelBom In UnitSubAssembly
                                                            Dim NewsubAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, subAssembly, True, True)
                                                            NewUnitSubAssembly.Add(NewsubAssembly1)
                                                            For Each ComponentPart1 As MultilevelBom In subAssembly
                                                                Dim NewComponentPart1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, ComponentPart1, True, True)
                                                                NewsubAssembly1.Add(NewComponentPart1)
                                                            Next
                                                        Next
                                                    End If
                                                ElseIf ComponentPartName.StartsWith("Frame Weatherstrip") Then
                                                    Dim WeatherstripType As String
                                                    ' This answer is read from the "Lineal-Bulk Parts"
                                                    ' group of window 0, not from "Unit".
                                                    WeatherstripType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Lineal-Bulk Parts", "Type of Weatherstrip", True)
                                                    ' The answer must contain the line's Profile value
                                                    ' as a substring; for example, an answer "Foam Bulb
                                                    ' Black" accepts profile "Foam Bulb". Lines with no
                                                    ' Profile instruction are skipped.
                                                    If Not ComponentPartLine.Instructions("Profile") Is Nothing AndAlso WeatherstripType.Contains(ComponentPartLine.Instructions("Profile").Value) Then
                                                        LooseParts.Parts.Add(ComponentPartLine)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' This is the third level inside the unit line. Only the five
                                    ' name slots count here, with no description fallback. Every
                                    ' nested sub-assembly is marked removed after its parts are
                                    ' scanned.
                                    For Each UnitComponentSubAssembly As MultilevelBom In UnitSubAssembly
                                        For Each ComponentPartLine As MultilevelBomPart In UnitComponentSubAssembly.Parts
                                            If (Not ComponentPartLine.Instructions("Component Part Name") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name").Value = ComponentPartName) Or
                                            (Not ComponentPartLine.Instructions("Component Part Name 2") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 2").Value = ComponentPartName) Or
                                            (Not ComponentPartLine.Instructions("Component Part Name 3") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 3").Value = ComponentPartName) Or
                                            (Not ComponentPartLine.Instructions("Component Part Name 4") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 4").Value = ComponentPartName) Or
                                            (Not ComponentPartLine.Instructions("Component Part Name 5") Is Nothing AndAlso ComponentPartLine.Instructions("Component Part Name 5").Value = ComponentPartName) Then
                                                'remove bead from steps in stop sets
                                                If ComponentPartLine.Description.Contains("Glazing Bead") Then
                                                    ' Setting the flag here affects only later sibling
                                                    ' sub-assemblies of this unit line, since the
                                                    ' current one is already being scanned.
                                                    FoundOne = True ' we want stop divided at the master line
                                                End If
                                                If ComponentPartLine.ID <> "MakeToOrderWoodPart" Then
                                                    LooseParts.Parts.Add(ComponentPartLine)
                                                Else
                                                    Dim NewUnitComponentSubAssembly As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, UnitComponentSubAssembly, True, True)
                                                    LooseParts.Add(NewUnitComponentSubAssembly)
                                                    For Each subAssembly As MultilevelBom In UnitComponentSubAssembly
                                                        Dim NewsubAssembly1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, subAssembly, True, True)
                                                        NewUnitComponentSubAssembly.Add(NewsubAssembly1)
                                                        For Each ComponentPart1 As MultilevelBom In subAssembly
                                                            Dim NewComponentPart1 As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, ComponentPart1, True, True)
                                                            NewsubAssembly1.Add(NewComponentPart1)
                                                        Next
                                                    Next
                                                End If

                                            End If
                                        Next
                                        UnitComponentSubAssembly.Instructions.Add(RemoveAssemblyInstruction)
                                        AddAssembyInstructionToAllSubassemblies(UnitComponentSubAssembly, RemoveAssemblyInstruction)
                                        ' The radius check runs over every direct kit part, not
                                        ' just this sub-assembly's, and the flag is never reset.
                                        ' One radius part collected from any window therefore sets
                                        ' it for the rest of the run. Copied assemblies are not
                                        ' checked.
                                        If LooseParts.Parts.Count > 0 Then
                                            For Each mbp As MultilevelBomPart In LooseParts.Parts
                                                If Not mbp.Instructions("Radius") Is Nothing Then
                                                    IsRadiusOrDirectSetPatio = True
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                                ' Every sub-assembly of the unit line is marked, including those
                                ' skipped because of FoundOne. The unit line itself stays unmarked
                                ' on this path.
                                UnitSubAssembly.Instructions.Add(RemoveAssemblyInstruction)
                                AddAssembyInstructionToAllSubassemblies(UnitSubAssembly, RemoveAssemblyInstruction)
                                If LooseParts.Parts.Count > 0 Then
                                    For Each mbp As MultilevelBomPart In LooseParts.Parts
                                        If Not mbp.Instructions("Radius") Is Nothing Then
                                            IsRadiusOrDirectSetPatio = True
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    Next
                    ' A visible "Other Component Part Number (If Available)" question adds one
                    ' custom line on top of anything already collected. The placeholder below is
                    ' used only when this question is missing or hidden. The group null check here
                    ' also covers the later "Unit" group reads in this branch.
                    If Not Common.Windows(0).QuestionGroups("Unit") Is Nothing AndAlso _
                    Not Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)") Is Nothing AndAlso _
                    Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").Visible Then
                        Dim ComponentPartNumber As String = Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").CurrentStringValue

                        ' With no number entered, the line gets the number
                        ' "CustomSpecialOrderPart" and is flagged as special order. A typed number
                        ' leaves SpecialOrder unset.
                        If ComponentPartNumber.Length = 0 Then
                            ComponentPartNumber = "CustomSpecialOrderPart"
                        End If
                        ' The description and part type come from their questions only when those
                        ' are visible and non-empty. Otherwise they stay empty strings and are
                        ' still written to the line.
                        Dim Description As String = ""
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)").CurrentStringValue.Length > 0 Then
                            Description = Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)").CurrentStringValue
                        End If
                        Dim PartType As String = ""
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part").CurrentStringValue.Length > 0 Then
                            PartType = Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part").CurrentStringValue
                        End If
                        ' Quantity starts at 1, so the kit quantity scaling below multiplies this
                        ' line like any collected part.
                        Dim NewComponentPartLine As New MultilevelBomPart(ComponentPartNumber, 1)
                        If ComponentPartNumber = "CustomSpecialOrderPart" Then NewComponentPartLine.SpecialOrder = True
                        NewComponentPartLine.Description = Description
                        AddNewPartInstruction(NewComponentPartLine, "Quantity", 1)
                        AddNewPartInstruction(NewComponentPartLine, "Part Type", PartType)
                        AddNewPartInstruction(NewComponentPartLine, "Component Part Type", ComponentPartType)
                        AddNewPartInstruction(NewComponentPartLine, "Which Piece", WhichPiece)
                        LooseParts.Parts.Add(NewComponentPartLine)

                        ' Interior and exterior answers are joined with "/", so "White" and
                        ' "Bronze" give "White/Bronze". With only one of them answered, that one
                        ' is used alone. The Color instruction is added even when it is empty.
                        Dim Color As String = ""
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Interior Finish and Color") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Interior Finish and Color").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Interior Finish and Color").CurrentStringValue.Length > 0 Then
                            Color = Common.Windows(0).QuestionGroups("Unit").Questions("Interior Finish and Color").CurrentStringValue
                        End If
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Exterior Finish and Color") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Exterior Finish and Color").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Exterior Finish and Color").CurrentStringValue.Length > 0 Then
                            If Color.Length = 0 Then
                                Color = Common.Windows(0).QuestionGroups("Unit").Questions("Exterior Finish and Color").CurrentStringValue
                            Else
                                Color = Color & "/" & Common.Windows(0).QuestionGroups("Unit").Questions("Exterior Finish and Color").CurrentStringValue
                            End If
                        End If
                        AddNewPartInstruction(NewComponentPartLine, "Color", Color)
                        'add species 
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Component Species") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Component Species").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Component Species").CurrentStringValue.Length > 0 Then
                            AddNewPartInstruction(NewComponentPartLine, "Species", Common.Windows(0).QuestionGroups("Unit").Questions("Component Species").CurrentStringValue)
                        End If
                        'add fingerjoint
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Component Fingerjoints") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Component Fingerjoints").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Component Fingerjoints").CurrentStringValue.Length > 0 Then
                            AddNewPartInstruction(NewComponentPartLine, "Fingerjoints", Common.Windows(0).QuestionGroups("Unit").Questions("Component Fingerjoints").CurrentStringValue)
                        End If
                        ' Species, fingerjoints and length are added only when their question is
                        ' visible and answered. Cut Length and its fractional-inch twin both take
                        ' the raw length text unchanged, and the twin is added only if the line
                        ' does not already have it.
                        If Not Common.Windows(0).QuestionGroups("Unit").Questions("Component Length") Is Nothing AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Component Length").Visible AndAlso _
                        Common.Windows(0).QuestionGroups("Unit").Questions("Component Length").CurrentStringValue.Length > 0 Then
                            AddNewPartInstruction(NewComponentPartLine, "Cut Length", Common.Windows(0).QuestionGroups("Unit").Questions("Component Length").CurrentStringValue)
                            If NewComponentPartLine.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                                AddNewPartInstruction(NewComponentPartLine, "Cut Length (Fractional Inches)", Common.Windows(0).QuestionGroups("Unit").Questions("Component Length").CurrentStringValue)
                            End If
                        End If
                    ElseIf LooseParts.Parts.Count = 0 And LooseParts.Count = 0 Then
                        Dim NewComponentPartLine As New MultilevelBomPart("Special Order Component Part", 1)
                        ' The placeholder has a fixed part number and the ID
                        ' "CustomSpecialOrderPart". The custom line above uses that same text as
                        ' its part number instead.
                        NewComponentPartLine.ID = "CustomSpecialOrderPart"
                        Dim Description As String = "Component Part Number Unknown"
                        If ComponentPartName <> "" Then Description = ComponentPartName
                        NewComponentPartLine.Description = Description
                        NewComponentPartLine.SpecialOrder = True
                        AddNewPartInstruction(NewComponentPartLine, "Quantity", 1)
                        AddNewPartInstruction(NewComponentPartLine, "Part Type", ComponentPartName)
                        AddNewPartInstruction(NewComponentPartLine, "Component Part Type", ComponentPartType)
                        AddNewPartInstruction(NewComponentPartLine, "Which Piece", WhichPiece)
                        ' "Parts Only" never gets the placeholder, so such a kit can stay empty
                        ' and is still attached below.
                        If kind <> "Parts Only" Then LooseParts.Parts.Add(NewComponentPartLine)
                    End If
                    ' The default of 1 leaves quantities unchanged when the kit quantity question
                    ' is missing or hidden.
                    Dim Mult As Single = 1
                    If Not Common.Windows(0).QuestionGroups("Unit") Is Nothing AndAlso Not Common.Windows(0).QuestionGroups("Unit").Questions("Kit Quantity") Is Nothing Then
                        If Common.Windows(0).QuestionGroups("Unit").Questions("Kit Quantity").Visible Then
                            ' Each direct kit part with a numeric Quantity has its Quantity, its
                            ' EDI Quantity if present, and its Value multiplied; Quantity "2" with
                            ' kit quantity 3 becomes 6. Parts with a non-numeric quantity, and
                            ' parts inside copied assemblies, are not scaled.
                            Mult = Common.Windows(0).QuestionGroups("Unit").Questions("Kit Quantity").CurrentFloatValue
                            For Each ComponentPart As MultilevelBomPart In LooseParts.Parts
                                If Not ComponentPart.Instructions("Quantity") Is Nothing AndAlso _
                                IsNumeric(ComponentPart.Instructions("Quantity").Value) Then
                                    Dim NewQuantity As Single
                                    ' The instruction value is converted to a number implicitly.
                                    ' The IsNumeric test just above keeps that conversion from
                                    ' failing.
                                    NewQuantity = ComponentPart.Instructions("Quantity").Value * Mult
                                    ComponentPart.Instructions("Quantity").Value = NewQuantity
                                    If Not ComponentPart.Instructions("EDI Quantity") Is Nothing Then
                                        ComponentPart.Instructions("EDI Quantity").Value = NewQuantity
                                    End If
                                    ComponentPart.Value = ComponentPart.Value * Mult
                                    If ComponentPartType = "Glazing Bead" Then
                                        For Each instr As MultilevelBomInstruction In ComponentPart.Instructions
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                    'remove quantiies from clips and hangers and brackets
                    For Each cp As MultilevelBomPart In LooseParts.Parts
                        ' These two part IDs, or any part whose Part Type is "Saddle", set
                        ' AddAstragal. That moves the end of the method off the plain loose path
                        ' and onto the swing door route.
                        Select Case cp.ID
                            Case "DoorGlass-BradedorSupply", "DoorSaddle-BradedorSupply"
                                AddAstragal = True
                        End Select
                        If GetInstructionValues(cp.Instructions("Part Type")) = "Saddle" Then
                            AddAstragal = True
                        End If
                        ' This runs after kit scaling, so hardware lines end at quantity 1 and
                        ' value 1 whatever was ordered. A hardware line of 4 scaled by 3 to 12 is
                        ' reset to 1. Parts without a Part Class or a Quantity are left as they
                        ' are.
                        If Not cp.Instructions("Part Class") Is Nothing And Not cp.Instructions("Quantity") Is Nothing Then
                            If cp.Instructions("Part Class").Value = "Hardware" Then
                                cp.Instructions("Quantity").Value = 1
                                cp.Value = 1
                            End If
                        End If
                    Next
                    ' A kit holding only copied assemblies and no direct parts is attached only
                    ' for "Parts Only". If window 0's first BOM entry is not named "Unit", the kit
                    ' is built but never attached and no routing is set.
                    If LooseParts.Parts.Count > 0 Or (kind = "Parts Only") Then
                        If Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso _
                        Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                            Dim UnitDoesExist As Boolean = False
                            ' With a numeric unit, the kit is added to the first BOM entry of
                            ' every window that has a BOM and whose indicator ends with that unit
                            ' number. If no window matches, or the unit is not numeric, the kit
                            ' goes under window 0's unit.
                            If Not ComponentPartUnit = "" And IsNumeric(ComponentPartUnit) Then
                                For Each window1 As AWindow In Common.Windows
                                    If IndicatorEndsWithUnit(window1.VisualIndicator, ComponentPartUnit) And window1.MultiLevelBOM.Count > 0 Then
                                        window1.MultiLevelBOM(0).Add(LooseParts)
                                        UnitDoesExist = True
                                    End If
                                Next
                            End If
                            If UnitDoesExist = False Then
                                Common.Windows(0).MultiLevelBOM(0).Add(LooseParts)
                            End If
                            ' This overwrites the "Component Parts" description set when the kit
                            ' was created.
                            LooseParts.Description = "Loose Component Parts"
                            LooseParts.Value = 1
                            AddNewAssembyInstruction(LooseParts, "Assembly Description", "Loose Component Parts")
                            Dim PartSequence As New MultilevelBomInstruction("Product Sequence", "Loose Component Parts")
                            ' On the plain loose path, the same Product Sequence instruction
                            ' object is put on the kit and on window 0's unit entry, either
                            ' replacing the existing value or adding the instruction.
                            If AddAstragal = False And AddPanelAstragalOnly = False And IsRadiusOrDirectSetPatio = False Then
                                LooseParts.Instructions.Add(PartSequence)
                                If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence") Is Nothing Then
                                    Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value = PartSequence.Value
                                Else
                                    Common.Windows(0).MultiLevelBOM(0).Instructions.Add(PartSequence)
                                End If
                                ' When window 0's unit has a Work Center, that value is
                                ' overwritten. Otherwise the instruction is added to the kit, not
                                ' to the unit.
                                If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Work Center") Is Nothing Then
                                    Common.Windows(0).MultiLevelBOM(0).Instructions("Work Center").Value = "Bradedor Loose"
                                Else
                                    AddNewAssembyInstruction(LooseParts, "Work Center", "Bradedor Loose")
                                End If
                            End If
                            ' When the shared BOM begins with the window-instructions parent, its
                            ' product sequences are updated on the plain path only. Container Type
                            ' and Loose are added whatever the flags are.
                            If Common.MultiLevelBOM.Count > 0 AndAlso Common.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                                If AddAstragal = False And AddPanelAstragalOnly = False And IsRadiusOrDirectSetPatio = False Then
                                    If Not Common.MultiLevelBOM(0).Instructions("Product Sequence") Is Nothing Then
                                        Common.MultiLevelBOM(0).Instructions("Product Sequence").Value = PartSequence.Value
                                    Else
                                        Common.MultiLevelBOM(0).Instructions.Add(PartSequence)
                                    End If
                                    If Not Common.MultiLevelBOM(0).Instructions("All Product Sequences") Is Nothing Then
                                        Common.MultiLevelBOM(0).Instructions("All Product Sequences").Value = PartSequence.Value
                                    End If
                                End If
                                AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Container Type", Common.CategoryCode)
                                Dim Loose As String = GetLooseInstructionValueForComponentPartKits(Common, Common.Windows(0))
                                AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Loose", Loose)
                            End If
                            ' On the plain path, every "Unit" line in every window gets a new
                            ' empty routing list.
                            If AddAstragal = False And AddPanelAstragalOnly = False And IsRadiusOrDirectSetPatio = False Then
                                For i As Integer = 0 To Common.Windows.Count - 1
                                    For Each UnitLineBom As MultilevelBom In Common.Windows(i).MultiLevelBOM
                                        If UnitLineBom.Name = "Unit" Then
                                            Dim R As ArrayList
                                            R = New ArrayList
                                            UnitLineBom.Routing = R
                                        End If
                                    Next
                                Next
                            End If
                            ' Routes holds LooseParts.Routing. The fixed-route branches pass it to
                            ' BOM_AddRouteCodes, and the loop at the end walks it.
                            Dim Routes As ArrayList
                            'add routing
                            Routes = LooseParts.Routing
                            'routings filter  if all loose remove code if some on main line
                            If AddAstragal = False And AddPanelAstragalOnly = False And IsRadiusOrDirectSetPatio = False Then
                                ' On the plain path, dev and test servers use
                                ' AddLoosePartsRoutings, and all other servers use
                                ' AddComponentPartPackagingScheduleAndRoutings2.
                                Dim UseDev As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(Common.Windows(0))
                                Dim UseTest As Boolean = CSSharedFunctions.CC_IsUserOnTestServer(Common.Windows(0))


                                If UseDev Or UseTest Then
                                    AddLoosePartsRoutings(Common, Common, LooseParts)
                                Else
                                    AddComponentPartPackagingScheduleAndRoutings2(Common, Common, LooseParts)
                                End If
                            ElseIf AddPanelAstragalOnly = False And IsRadiusOrDirectSetPatio = False Then
                                ' This is reached when AddAstragal is the only flag set. It adds
                                ' the swing door assembly route code with the numbers as written,
                                ' and puts a swing door releasing view on the kit.
                                CSSharedFunctions.BOM_AddRouteCodes(Routes, "Bradedor Swing Door Assembly", 91, 0, 0)
                                AddNewAssembyInstruction(LooseParts, "Releasing View", "2059W - Bradedor Swing Door")
                            ElseIf IsRadiusOrDirectSetPatio = False Then
                                ' This is reached when the panel astragal flag is set without the
                                ' radius flag. The complementary-patio model gets its own
                                ' releasing view.
                                CSSharedFunctions.BOM_AddRouteCodes(Routes, "Bradedor Sliding Patio Master", 86, 0, 0)
                                If isForgentComplementaryPatio Then
                                    AddNewAssembyInstruction(LooseParts, "Releasing View", "2142W - Bradedor Sliding Patio Door Forgent Complementary")
                                Else
                                    AddNewAssembyInstruction(LooseParts, "Releasing View", "2034W - Bradedor Sliding Patio Door")
                                End If
                            ElseIf IsRadiusOrDirectSetPatio = True Then
                                ' Radius or direct-set kits get only this route code and no
                                ' releasing view.
                                CSSharedFunctions.BOM_AddRouteCodes(Routes, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                            End If
                            ' args(3) declares four slots. The first three stay fixed, and slot 3
                            ' is overwritten with each workstation's description before each call.
                            Dim args(3) As Object
                            args(0) = Common
                            args(1) = Common.Windows(0)
                            args(2) = LooseParts
                            For Each currentWorkstation As Workstation In Routes
                                args(3) = currentWorkstation.Description
                                ' There is one call per workstation in Routes, in list order. An
                                ' empty routing list makes no calls.
                                LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", args)
                            Next
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Tests whether indicator ends with unit as a whole number. "W1" with "1" is True; "W11" with
    ''' "1" is False because the character before the match is a digit; "12" with "12" is True.
    ''' Callers pass only non-empty numeric unit values, and a Nothing indicator would throw.
    ''' </summary>
    Private Function IndicatorEndsWithUnit(ByVal indicator As String, ByVal unit As String) As Boolean
        If Not indicator.EndsWith(unit) Then Return False
        ' An exact match has no preceding character to check.
        If indicator.Length = unit.Length Then Return True
        ' The character just before the match must not be a digit. For "A21" and "21" that
        ' character is 'A', so the result is True.
        Return Not Char.IsDigit(indicator(indicator.Length - unit.Length - 1))
    End Function
#End Region    
End Class

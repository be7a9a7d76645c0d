' Builds the shop-floor routing for a configured order by attaching work-center, production-line
' and report-list instructions to its bill-of-materials trees. The single method makes two passes.
' The first walks each window's own multi-level BOM and routes the Unit node and every
' second-level node (frame, panel, sash, jambliner, screen, accessory pack, glass, grille bars) to
' report helpers chosen by that window's unit or sash production line. The second walks the shared
' wrapping BOM in Common and routes mull, casing, sill and parent nodes by the wrapping production
' line. Flags and the production-line string carry over from the first pass into the second, and
' three order-wide instructions are added last.
Option Strict Off
Imports TormeVex
Imports ZALDETIA.DataLayer

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns nothing; every result is an instruction added in place to a BOM node of Common or of
    ''' one of its windows. Common.Windows must hold at least one window, because Windows(0) is read
    ''' before any loop. Several unit-wide facts (radius-in-square-out, multi-slide, the sub-mull
    ''' group, the blind-stop answer in the second pass) come only from Windows(0). Radius-head and
    ''' geometric status are read again for each window.
    ''' </summary>
    Public Sub AddReportInstructions_Wood(ByVal Common As WeltaRia.VSACommon)

        Dim blnThisUnitIsARadiusHead As Boolean
        Dim blnThisUnitIsAGeometricUnit As Boolean
        Dim blnThisUnitIsAFoldingDoorOrWindow As Boolean
        Dim blnThisUnitIsAFrenchSlider As Boolean
        Dim blnThisUnitIsALiftandSlide As Boolean
        Dim blnThisUnitIsAMultiSlide As Boolean
        Dim blnThisUnitIsRadiusinSquareOut As Boolean
        Dim blnIsCornerUnit As Boolean
        Dim blnIsVivanteUnit As Boolean
        Dim blnTransom As Boolean
        Dim blnDirectSet As Boolean
        Dim blnRadiusBox As Boolean
        Dim strProductionLine As String = ""
        ' The sub-mull group is taken from the first window and shared by both passes. Each place
        ' that walks its Mulls or WIDs checks it for Nothing first. The second pass passes it
        ' unchanged to the mull-type, summary and category helpers.
        Dim smgCurrentSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        ' These three flags start False and are only ever set to True inside the window loop,
        ' never reset. After the loop they mean "at least one window was radius-head", "at least
        ' one was geometric" and "at least one was a radius-head swinging door". The second pass
        ' reads them only at casing and extension-jamb nodes.
        blnTransom = False
        blnDirectSet = False
        ' These flags are computed once from Windows(0) and keep that value for every window in
        ' the loop. Only the radius-in-square-out and multi-slide results are read further down;
        ' the others are set here only.
        blnThisUnitIsRadiusinSquareOut = CC_IsRadiusInSquareOut(Common.Windows(0))
        blnRadiusBox = False
        blnThisUnitIsAFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(Common.Windows(0))
        blnThisUnitIsAFrenchSlider = CSSharedFunctions.CC_IsSlidingDoor(Common.Windows(0))
        blnThisUnitIsALiftandSlide = CSSharedFunctions.CC_IsLiftandSlide(Common.Windows(0))
        blnThisUnitIsAMultiSlide = CSSharedFunctions.CC_IsMultiSlide(Common.Windows(0))
        blnIsCornerUnit = CC_IsCornerSection(Common.Windows(0))
        blnIsVivanteUnit = CC_IsVivante(Common.Windows(0))
        ' This default is replaced for every window by the Unit Type answer, so after the loop it
        ' holds whatever the last window's tree option became.
        Dim strTreeOption As String = "Complete Unit"

        ' Each window is processed in full before the next. The per-window values set just below
        ' (tree names, model, tree option, grille type and both production lines) are recomputed
        ' here. Any overrides made deeper in the loop therefore last only until the next window
        ' starts.
        For intWindowIndex As Integer = 0 To Common.Windows.Count - 1
            Dim strProductTreeName As String = CustomString("ReturnProductTreeName", Nothing, Common.Windows(intWindowIndex))
            Dim strWindowProduct As String = CustomString("ReturnWindowProductName", Nothing, Common.Windows(intWindowIndex))
            Dim strModel As String
            Dim strSashProductionLine As String
            Dim strReplacementItem As String
            Dim strSashMaterial As String
            Dim strGrilleType As String

            ' Unlike the Windows(0) flags above, radius-head and geometric status are read per
            ' window. These are the values that drive the Unit work-center choice and the
            ' accumulating flags.
            blnThisUnitIsARadiusHead = CC_IsRadiusHead(Common.Windows(intWindowIndex))
            blnThisUnitIsAGeometricUnit = CC_IsGeometric(Common.Windows(intWindowIndex))

            strModel = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Unit", "Model")
            ' Tree option precedence is: the Unit Type answer, then a Replacement Item of Glass,
            ' Screen or Sash Only, then the stand-alone glass check, which wins. For example, Unit
            ' Type "Complete Unit" with Replacement Item "Screen Only" gives "Screen Only"; if the
            ' window is also stand-alone component glass, it ends as "Glass Only".
            strTreeOption = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Unit", "Unit Type")
            strReplacementItem = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Unit", "Replacement Item")
            strSashMaterial = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Unit", "Sash Material")
            ' A non-empty Replacement Item that is not one of the three listed values leaves the
            ' Unit Type answer in place. The length test runs before the comparison, so an empty
            ' answer never reaches the Select.
            If (strReplacementItem.Length > 0 And strReplacementItem <> "Complete Unit") Then
                Select Case strReplacementItem
                    Case "Glass Only", "Screen Only", "Sash Only"
                        strTreeOption = strReplacementItem
                End Select
            End If
            If (CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(Common.Windows(intWindowIndex))) Then
                strTreeOption = "Glass Only"
            End If
            ' The grille type decides, further down, whether interior and exterior bars get PDL
            ' lists, wood grille lists or cut-lite lists. Any other value leaves bars without
            ' those lists.
            strGrilleType = GetGrilleAppBackEndValue(Common.Windows(intWindowIndex).Grilleapp)

            If blnThisUnitIsARadiusHead Then
                blnTransom = True
            End If

            If blnThisUnitIsAGeometricUnit Then
                blnDirectSet = True
            End If

            ' A radius box needs both a radius head and one of the two swinging-door product
            ' names. In the second pass it suppresses the 1186W list on casing and extension-jamb
            ' nodes even when the transom or direct-set flag is set.
            If blnThisUnitIsARadiusHead And (strWindowProduct = "Exterior Swinging Door" Or strWindowProduct = "Commercial Swinging Door") Then
                blnRadiusBox = True
            End If

            ' The unit-level line drives the Unit work center and the frame, jambliner, screen,
            ' storm-combination and accessory-pack routing. The sash line starts equal to it and
            ' differs only for radius-in-square-out units, where the sash level is looked up
            ' separately. Both strings can be reassigned further down inside the same window.
            strProductionLine = GetProductionLine_Units_Wood(Common.Windows(intWindowIndex), "Unit")
            strSashProductionLine = strProductionLine
            If blnThisUnitIsRadiusinSquareOut Then
                strSashProductionLine = GetProductionLine_Units_Wood(Common.Windows(intWindowIndex), "Sash")
            End If
            ' The blind-stop answer is read once per window. It is used both for the frame-line
            ' swap below and to decide whether double-hung frames get the radius frame lists or
            ' the plain frame assembly.
            Dim strRadiusBlindstop As String = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Unit", "Radius Blind Stop/Casing")

            ' Every top-level node of the window's BOM goes through three steps in order: the Unit
            ' handling (only when the node is named "Unit"), the field-mull check, and the routing
            ' of its direct children.
            For intMBOMIndex As Integer = 0 To Common.Windows(intWindowIndex).MultiLevelBOM.Count - 1
                Dim mbomUnit As MultilevelBom
                Dim miInstruction_WorkCenter As MultilevelBomInstruction

                mbomUnit = Common.Windows(intWindowIndex).MultiLevelBOM.Item(intMBOMIndex)
                If mbomUnit.Name = "Unit" Then

                    ' The instruction starts with an empty value and is attached only if one of
                    ' the branches below fills it. A production line not named in the Select
                    ' leaves the Unit node without a work center, unless the loose-only override
                    ' applies.
                    miInstruction_WorkCenter = New MultilevelBomInstruction("Work Center", "")

                    ' VB gives Not and And priority over Or, so this reads as (neither radius-head
                    ' nor geometric) Or (line is one of the three lines that get the 1171W list).
                    ' A radius-head unit on one of those three lines therefore still uses the
                    ' plain mapping. A geometric unit on "Casement Assembly" falls to the Else
                    ' branch.
                    If Not blnThisUnitIsARadiusHead And Not blnThisUnitIsAGeometricUnit Or (strProductionLine = "VistaLuxe Window Assembly" Or strProductionLine = "VistaLuxe Door Assembly" Or strProductionLine = "Bradedor VistaLuxe Oversized") Then
                        ' Most lines map to a work center of the same name. Only a few are
                        ' renamed: "Sliding Patio Door Assembly" becomes "Sliding Patio Assembly",
                        ' "KKron Prep" gains " Assembly", and the three 1171W lines get shortened
                        ' names and also attach parts lists to the Unit node.
                        Select Case strProductionLine
                            Case "Casement Assembly"
                                miInstruction_WorkCenter.Value = "Casement Assembly"


                            Case "Double Hung Assembly"
                                miInstruction_WorkCenter.Value = "Double Hung Assembly"


                            Case "Sliding Window Assembly"
                                miInstruction_WorkCenter.Value = "Sliding Window Assembly"
                            Case "Sliding Patio Assembly", "Sliding Patio Door Assembly"
                                miInstruction_WorkCenter.Value = "Sliding Patio Assembly"
                            Case "Exterior Door Assembly"
                                miInstruction_WorkCenter.Value = "Exterior Door Assembly"

                            Case "Swing Door Transom Assembly"
                                miInstruction_WorkCenter.Value = "Swing Door Transom Assembly"
                            Case "Folding Door Assembly"
                                miInstruction_WorkCenter.Value = "Folding Door Assembly"
                            Case "MultiSlide Door Assembly"
                                miInstruction_WorkCenter.Value = "MultiSlide Door Assembly"
                            Case "Majesta Assembly"
                                miInstruction_WorkCenter.Value = "Majesta Assembly"
                            Case "KKron Prep"
                                miInstruction_WorkCenter.Value = "KKron Prep Assembly"
                            Case "Casement Push Out Assembly"
                                miInstruction_WorkCenter.Value = "Casement Push Out Assembly"
                            Case "Radius and Direct Set Assembly"
                                miInstruction_WorkCenter.Value = "Radius and Direct Set Assembly"
                            Case "Radius Door Assembly"
                                miInstruction_WorkCenter.Value = "Radius Door Assembly"
                            Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                miInstruction_WorkCenter.Value = "VistaLuxe Windows"
                                ' The window-assembly lines get the 1171W packing list on the Unit
                                ' node. The door line at the next case adds the 1111W door parts
                                ' list before the same packing list.
                                Add_1171W_VistaLuxePartsPackingList(Common.Windows(intWindowIndex), mbomUnit)
                            Case "VistaLuxe Door Assembly"
                                miInstruction_WorkCenter.Value = "VistaLuxe Doors"
                                Add_1111W_VistaLuxeDoorPartsList(Common.Windows(intWindowIndex), mbomUnit)
                                Add_1171W_VistaLuxePartsPackingList(Common.Windows(intWindowIndex), mbomUnit)
                            Case "Bradedor PDL"
                                miInstruction_WorkCenter.Value = "Bradedor PDL"
                            Case "Fort Collins Window and Door Assembly"
                                miInstruction_WorkCenter.Value = "Fort Collins Window and Door Assembly"
                            Case "Tilt-Turn Assembly"
                                miInstruction_WorkCenter.Value = "Tilt-Turn Assembly"
                        End Select

                    Else
                        ' Only "Radius Door Assembly" keeps its own work center for radius or
                        ' geometric units. Every other line, for example "Double Hung Assembly" on
                        ' a radius-head unit, is sent to "Radius and Direct Set Assembly".
                        If blnThisUnitIsARadiusHead Or blnThisUnitIsAGeometricUnit Then

                            Select Case strProductionLine
                                Case "Radius Door Assembly"
                                    miInstruction_WorkCenter.Value = "Radius Door Assembly"
                                Case Else
                                    miInstruction_WorkCenter.Value = "Radius and Direct Set Assembly"
                            End Select
                        End If

                    End If

                    ' This check runs after the mapping, so a Screen Only or Glass Only tree
                    ' option replaces any work center chosen above with the fixed loose work
                    ' center.
                    If strTreeOption = "Screen Only" Or strTreeOption = "Glass Only" Then
                        miInstruction_WorkCenter.Value = "Bradedor Loose"
                    End If
                    ' An empty value means no branch chose a work center, and no instruction is
                    ' added.
                    If miInstruction_WorkCenter.Value <> "" Then
                        mbomUnit.Instructions.Add(miInstruction_WorkCenter)
                    End If

                    Dim blnLengthIsCustom As Boolean = False
                    If Common.Windows(intWindowIndex).MultiLevelBOM(intMBOMIndex).Instructions("Call Width") IsNot Nothing Then
                        If Common.Windows(intWindowIndex).MultiLevelBOM(intMBOMIndex).Instructions("Call Width").Value = "Custom" Then
                            blnLengthIsCustom = True
                        End If
                    End If


                    If Common.Windows(intWindowIndex).MultiLevelBOM(intMBOMIndex).Instructions("Call Height") IsNot Nothing Then
                        If (blnLengthIsCustom = False) Then
                            If Common.Windows(intWindowIndex).MultiLevelBOM(intMBOMIndex).Instructions("Call Height").Value = "Custom" Then
                                blnLengthIsCustom = True
                            End If
                        End If
                    End If

                    ' Every Unit node gets the 1002K label instruction, whatever its line. Custom
                    ' units also get the 1099W custom assembly list.
                    Add_1002K_NFRCLabels(Common.Windows(intWindowIndex), mbomUnit)

                    If CC_IsCustomUnit(Common.Windows(intWindowIndex)) Then
                        Add_1099W_CustomUnitAssembly(Common.Windows(intWindowIndex), mbomUnit)
                    End If

                End If
                ' This check runs for every top-level node, not only the Unit node, and it always
                ' looks at the mulls of the group taken from Windows(0). One mull whose type name
                ' is "FieldMull" is enough to set the flag.
                Dim blnVLMFieldMull As Boolean = False
                If smgCurrentSMG IsNot Nothing Then
                    For Each mullItem As Mull In smgCurrentSMG.Mulls
                        If mullItem.MullType.ToString = "FieldMull" Then
                            blnVLMFieldMull = True
                        End If
                    Next
                End If
                If blnVLMFieldMull Then
                    ' The loop ends True only when the group has at least one WID and every WID is
                    ' in the tested series and is not a complementary product. The first mismatch
                    ' resets the flag and stops the scan. An empty WIDs list leaves it False.
                    Dim blnAllVL As Boolean = False
                    If smgCurrentSMG IsNot Nothing Then
                        For Each wid As AWindow In smgCurrentSMG.WIDs
                            If wid.SeriesName = "VistaLuxe Collection" AndAlso Not CC_IsComplementaryProducts(wid) Then
                                blnAllVL = True
                            Else
                                blnAllVL = False
                                Exit For
                            End If
                        Next
                    End If
                    If blnAllVL Then
                        ' Because this sits inside the node loop, the 1114W schedule is requested
                        ' once for each top-level node that meets the test. Each call receives
                        ' that node and the node's own wrapping production line.
                        Add_1114W_VistaluxeFieldMullScheduleInstruction(Common, smgCurrentSMG, Common.Windows(intWindowIndex), mbomUnit, GetProductionLine_Wrapping_Wood(Common, mbomUnit))
                    End If
                End If
                ' Enumerating a MultilevelBom yields its child BOMs, so this walks the direct
                ' children of the current top-level node. Each child is routed by its Name in the
                ' If/ElseIf chain below.
                For Each mbomLevel1 As TormeVex.MultilevelBom In Common.Windows(intWindowIndex).MultiLevelBOM.Item(intMBOMIndex)
                    ' A fresh work center is created for each child and seeded with the sash line
                    ' as it stands now. Strings are immutable, so reassigning
                    ' strSashProductionLine later for this same child does not change the value.
                    ' Only the explicit "Loose Glass Only" or "Wood Grille Assembly" assignments
                    ' below change it.
                    Dim miInstruction_WorkcenterSash As New MultilevelBomInstruction("Work Center", strSashProductionLine)

                    ' The center-closure answer is window-level but is read again for each child.
                    ' A non-empty answer makes astragal parts also receive the swing-door panel
                    ' assembly list.
                    Dim StrCenterClosure As String = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Hardware-Accessories", "Center Closure Seal")

                    ' For windows of the series tested here that have a radius blind stop, the
                    ' radius line is replaced by the double-hung line. The variable itself is
                    ' rewritten, so the change holds for the remaining children and top-level
                    ' nodes of this window. A Unit node reached after the swap is mapped to
                    ' "Double Hung Assembly".
                    If strRadiusBlindstop = "Yes" And Common.Windows(intWindowIndex).SeriesName = "Heritage Series" Then
                        If strProductionLine = "Radius and Direct Set Assembly" Then
                            strProductionLine = "Double Hung Assembly"
                        End If
                    End If

                    ' The tests run in order and use Contains for Frame, Panel, Sash and Screen. A
                    ' child whose name contains both "Frame" and "Sash" is handled only as a
                    ' frame.
                    If mbomLevel1.Name.Contains("Frame") Then
                        Select Case strProductionLine
                            Case "Folding Door Assembly"
                                Add_1076W_FoldingDoorFrameAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                                ' Folding door frames get the frame schedule on the whole frame
                                ' and a sill schedule for each part of every child named "Sill".
                                ' The crate-lumber parts are then tagged under the 1081W label.
                                For Each bomCrateSill As TormeVex.MultilevelBom In mbomLevel1
                                    If bomCrateSill.Name = "Sill" Then
                                        For Each mbpCrateSill As TormeVex.MultilevelBomPart In bomCrateSill.Parts
                                            Add_1075W_FoldingDoorSillAssemblySchedule(Common.Windows(intWindowIndex), mbpCrateSill)
                                        Next
                                    End If
                                Next
                                AddCrateLumberPartsAndInstructions(Common.Windows(intWindowIndex), mbomLevel1, "1081W - Crate Parts List")
                            Case "Sliding Patio Door Assembly"
                                Add_1104W_SlidingPatioFrameAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                                ' The sliding patio frame schedule is requested twice: once for
                                ' the frame node and once for its "Sill" child.
                                For Each bomCrateSill As TormeVex.MultilevelBom In mbomLevel1
                                    If bomCrateSill.Name = "Sill" Then
                                        Add_1104W_SlidingPatioFrameAssemblySchedule(Common.Windows(intWindowIndex), bomCrateSill)
                                    End If
                                Next

                            Case "MultiSlide Door Assembly"
                                Add_1129W_MultiSlideDoorFrameAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                            Case "VistaLuxe Door Assembly"

                                Add_1113W_VistaLuxeDoorFrameAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                                For Each bomSill As TormeVex.MultilevelBom In mbomLevel1
                                    If bomSill.Name = "Sill" Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomSill)
                                        For Each mbpSill As TormeVex.MultilevelBomPart In bomSill.Parts
                                            Add_1174W_SwingDoorSillAssembly(Common.Windows(intWindowIndex), mbpSill)
                                        Next
                                    End If
                                Next
                            Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"

                                For Each bomSill As TormeVex.MultilevelBom In mbomLevel1
                                    If bomSill.Name = "Sill" Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomSill)
                                        For Each mbpSill As TormeVex.MultilevelBomPart In bomSill.Parts
                                            Add_1174W_SwingDoorSillAssembly(Common.Windows(intWindowIndex), mbpSill)
                                        Next
                                    End If
                                Next
                            Case "Exterior Door Assembly"
                                Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), mbomLevel1)

                                For Each bomSill As TormeVex.MultilevelBom In mbomLevel1
                                    If bomSill.Name = "Sill" Then
                                        For Each mbpSill As TormeVex.MultilevelBomPart In bomSill.Parts
                                            Add_1174W_SwingDoorSillAssembly(Common.Windows(intWindowIndex), mbpSill)
                                        Next
                                    End If
                                    If bomSill.Name.Contains("Astragal") Then
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomSill.Parts
                                            Add_1177W_SwingDoorAstragalAssembly(Common.Windows(intWindowIndex), mbpAstragal)
                                        Next
                                    End If
                                Next
                            Case "Swing Door Transom Assembly"
                                Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                For Each bomAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomAstragal.Name.Contains("Astragal") Then
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomAstragal.Parts
                                            Add_1177W_SwingDoorAstragalAssembly(Common.Windows(intWindowIndex), mbpAstragal)
                                        Next
                                    End If
                                Next
                            ' Radius frames always get the 1186W interior list. Sill assembly
                            ' lists are added only for the tested series when the
                            ' IsComplementaryProducts custom value is 0. Double hung, single hung
                            ' and sash-kit products also get the 1298W and 1299W radius
                            ' double-hung lists.
                            Case "Radius and Direct Set Assembly"
                                Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                If Common.Windows(intWindowIndex).SeriesName = "VistaLuxe Collection" And CustomValue("IsComplementaryProducts", Common, Common.Windows(intWindowIndex)) = 0 Then
                                    For Each bomSill As TormeVex.MultilevelBom In mbomLevel1
                                        If bomSill.Name = "Sill" Then
                                            Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomSill)
                                            For Each mbpSill As TormeVex.MultilevelBomPart In bomSill.Parts
                                                Add_1174W_SwingDoorSillAssembly(Common.Windows(intWindowIndex), mbpSill)
                                            Next
                                        End If
                                    Next
                                End If
                                If strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Sash Kits" Then
                                    Add_1298W_RadiusDoubleHungSubAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                                ' The 1288W frame list is blocked in three cases. First, the
                                ' window is a door. Second, it is in the first tested series, not
                                ' complementary and not radius-head. Third, it is either in the
                                ' second tested series or a complementary product of the first,
                                ' and is none of the studio product, a radius head or geometric.
                                ' Inside the last group, And binds tighter than Or.
                                If Not CC_IsDoor(Common.Windows(intWindowIndex)) AndAlso Not (Common.Windows(intWindowIndex).SeriesName = "VistaLuxe Collection" And Not CC_IsComplementaryProducts(Common.Windows(intWindowIndex)) And Not CC_IsRadiusHead(Common.Windows(intWindowIndex))) AndAlso Not ((Common.Windows(intWindowIndex).SeriesName = "Ultra Series" Or Common.Windows(intWindowIndex).SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(Common.Windows(intWindowIndex))) And Not (strWindowProduct = "Double/Single Hung Studio" Or (CC_IsRadiusHead(Common.Windows(intWindowIndex)) Or CC_IsGeometric(Common.Windows(intWindowIndex))))) Then
                                    Add_1288W_RadiusAndDirectSetWindowFramePartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                End If

                            Case "Radius Door Assembly"
                                Add_1228W_RadiusDoorFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)

                                For Each bomSillAnnAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomSillAnnAstragal.Name = "Sill" Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomSillAnnAstragal)
                                        For Each mbpSill As TormeVex.MultilevelBomPart In bomSillAnnAstragal.Parts
                                            Add_1174W_SwingDoorSillAssembly(Common.Windows(intWindowIndex), mbpSill)
                                        Next
                                    End If
                                    If bomSillAnnAstragal.Name.Contains("Astragal") Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomSillAnnAstragal)
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomSillAnnAstragal.Parts
                                            Add_1177W_SwingDoorAstragalAssembly(Common.Windows(intWindowIndex), mbpAstragal)
                                        Next
                                    End If
                                Next
                            Case "Double Hung Assembly", "Sliding Window Assembly"
                                ' Each part is tested in turn: (not an Extension and a head, sill
                                ' or side jamb) Or a Blindstop. Every matching part adds 1288W and
                                ' 1298W again. The first part that fails adds 1203W and stops the
                                ' loop. For example, parts Jamb Head, Blindstop, Stop give two
                                ' rounds of radius lists, then 1203W. A frame with no parts gets
                                ' nothing.
                                If strRadiusBlindstop = "Yes" Then
                                    For Each mbp As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                        If Not mbp.Description.Contains("Extension") And (mbp.Description.Contains("Jamb Head") Or mbp.Description.Contains("Sill") Or mbp.Description.Contains("Jamb Left Side") Or mbp.Description.Contains("Jamb Right Side")) Or mbp.Description.Contains("Blindstop") Then
                                            Add_1288W_RadiusAndDirectSetWindowFramePartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                            Add_1298W_RadiusDoubleHungSubAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                        Else
                                            Add_1203W_DoubleHungFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                            Exit For
                                        End If
                                    Next
                                Else
                                    Add_1203W_DoubleHungFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)

                                End If
                            Case "Casement Assembly", "Casement Push Out Assembly"

                                ' Only the "Casement/Awning Transom" tree adds the transom list.
                                ' Every casement frame gets the frame assembly and the
                                ' stops-and-covers list.
                                If strProductTreeName = "Casement/Awning Transom" Then
                                    Add_1194W_CasementTransomAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                                Add_1311W_CasementFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                Add_1331W_CasementStopsAndCoversList(Common.Windows(intWindowIndex), mbomLevel1)

                            Case "Fort Collins Window and Door Assembly"

                                ' The finaling schedule is added first. Exterior doors then take
                                ' the door frame assembly, and everything else on this line takes
                                ' the window frame assembly.
                                Add_1214F_FortCollinsFinalingSchedule(Common.Windows(intWindowIndex), mbomLevel1)
                                If CSSharedFunctions.CC_IsExteriorDoor(Common.Windows(intWindowIndex)) Then
                                    Add_1212F_FortCollinsDoorFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                Else
                                    Add_1210F_FortCollinsWindowFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                End If

                                ' This scan covers all mulls in Common, not the sub-mull group,
                                ' and stops at the first factory mull. When one is found, the
                                ' frame is given an empty "Product Sequence" instruction if it has
                                ' none before 1028F is requested.
                                Dim blnIsMullInSubMullGroup As Boolean = False
                                For Each msMull As Mull In Common.Mulls
                                    If msMull.MullType.ToString = "FactoryMull" Then
                                        blnIsMullInSubMullGroup = True
                                        Exit For
                                    End If
                                Next
                                If blnIsMullInSubMullGroup Then
                                    If mbomLevel1.Instructions("Product Sequence") Is Nothing Then
                                        AddNewAssemblyInstruction(mbomLevel1, "Product Sequence", "")
                                    End If
                                    Add_1028F_MullingScheduleInstruction(Common, mbomLevel1, strProductionLine)
                                End If

                                ' On this line, only exterior doors get per-part sill assembly
                                ' (1174F) for their "Sill" children; window frames skip it.
                                If CSSharedFunctions.CC_IsExteriorDoor(Common.Windows(intWindowIndex)) Then
                                    For Each mbpSill As TormeVex.MultilevelBom In mbomLevel1
                                        If mbpSill.Name = "Sill" Then
                                            For Each mbpfcSill As TormeVex.MultilevelBomPart In mbpSill.Parts
                                                Add_1174F_SillAssembly(Common.Windows(intWindowIndex), mbpfcSill)
                                            Next
                                        End If
                                    Next
                                End If
                        End Select

                        ' After the line-specific branch, every frame's parts are scanned for
                        ' K-Bars. Aluminum extrusion K-Bars get the exterior PDL list plus the
                        ' pull and systematix cut lists. Wood K-Bars get only the PDL list, tagged
                        ' as wood interior.
                        For Each mbomPart As MultilevelBomPart In mbomLevel1.Parts

                            If GetInstructionValues(mbomPart.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(mbomPart.Instructions("Part Type")) = "K-Bar" Then
                                Add_1168W_WoodExteriorPDLPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbomPart, "Aluminum Exterior")
                                Add_1088W_PullExteriorLinealPDLBars(Common.Windows(intWindowIndex), mbomLevel1, mbomPart, strSashProductionLine)
                                Add_1092W_ExteriorPDLSystematixCutPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbomPart, strSashProductionLine)
                            ElseIf GetInstructionValues(mbomPart.Instructions("Part Class")) = "Wood Part" And GetInstructionValues(mbomPart.Instructions("Part Type")) = "K-Bar" Then
                                Add_1168W_WoodExteriorPDLPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbomPart, "Wood Interior")
                            End If
                        Next
                        ' The 1313W mull-before-paint list is added to every frame child, whatever
                        ' its production line.
                        Add_1313W_MullBeforePaintPartsList(Common.Windows(intWindowIndex), mbomLevel1)

                    ElseIf mbomLevel1.Name.Contains("Panel") Then
                        ' Panel routing may replace the sash line first. Transom trees outside the
                        ' tested series take the work center from the attribute table; otherwise
                        ' units passing the CGImyQ check take the "Sash" production line. The new
                        ' value stays for the rest of this window's children, but this child's
                        ' work-center instruction keeps the value from its creation.
                        If strProductTreeName.Contains("Transom") And Common.Windows(intWindowIndex).SeriesName <> "VistaLuxe Collection" Then
                            strSashProductionLine = GetTransomWorkCenterFromAttributeTable(Common.Windows(intWindowIndex), "Sash")
                        ElseIf CSSharedFunctions.CC_IsCGImyQ(Common.Windows(intWindowIndex)) Then
                            strSashProductionLine = GetProductionLine_Units_Wood(Common.Windows(intWindowIndex), "Sash")
                        End If
                        ' A line not named here adds no panel lists. "KKRON Prep" is listed with
                        ' no action, so it also adds nothing.
                        Select Case strSashProductionLine
                            Case "Folding Door Assembly"
                                For Each mbpPanel As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    ' Folding door panels get a parts-list entry per part, plus
                                    ' door metal lists when the sash material is extruded.
                                    ' Astragal children's parts are added to the same parts list.
                                    ' The panel is then tagged for crate lumber under the 1078W
                                    ' label.
                                    Add_1078W_FoldingDoorPanelsPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel, strSashProductionLine)
                                    End If
                                Next
                                For Each bomAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomAstragal.Name.Contains("Astragal") Then
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomAstragal.Parts
                                            Add_1078W_FoldingDoorPanelsPartsList(Common.Windows(intWindowIndex), bomAstragal, mbpAstragal)
                                        Next
                                    End If
                                Next
                                AddCrateLumberPartsAndInstructions(Common.Windows(intWindowIndex), mbomLevel1, "1078W - Folding Door Panel Parts List")
                            Case "MultiSlide Door Assembly"
                                For Each mbpPanel As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    Add_1105W_MultiSlideDoorPanelsPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel, strSashProductionLine)
                                    End If
                                Next
                                For Each bomAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomAstragal.Name.Contains("Astragal") Then
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomAstragal.Parts
                                            Add_1105W_MultiSlideDoorPanelsPartsList(Common.Windows(intWindowIndex), bomAstragal, mbpAstragal)
                                        Next
                                    End If
                                Next
                            Case "VistaLuxe Door Assembly"
                                Add_1112W_VistaLuxeDoorPanelAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                            Case "Exterior Door Assembly"
                                Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                For Each mbpPanel As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel, strSashProductionLine)
                                    End If
                                Next
                                ' Exterior door astragal parts always get the astragal assembly
                                ' list. They also get the panel assembly list when the
                                ' center-closure answer is not empty.
                                For Each bomAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomAstragal.Name.Contains("Astragal") Then
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomAstragal.Parts
                                            Add_1177W_SwingDoorAstragalAssembly(Common.Windows(intWindowIndex), mbpAstragal)
                                            If StrCenterClosure <> "" Then
                                                Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomAstragal, mbpAstragal)
                                            End If
                                        Next
                                    End If
                                Next
                            Case "Sliding Patio Door Assembly"
                                For Each mbpPanel As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    Add_1103W_SlidingPatioPanelAssembly(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel)
                                    Add_1310W_SlidingDoorPanelTenoningPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel, strSashProductionLine)
                                    End If
                                Next
                                ' VB evaluates And before Or here, so crate lumber is added for
                                ' "Frame Setup" or "Frame Knocked Down" whatever the hinging, and
                                ' for "Frame Setup and Stationary Panel(s) Installed" only when
                                ' hinging is neither Fixed nor Stationary. For example, Knocked
                                ' Down with Fixed hinging still gets crate lumber.
                                Dim strPanelHinging As String = GetInstructionValues(mbomLevel1.Instructions("Panel Hinging"))
                                Dim strFrameAssembly As String = GetInstructionValues(mbomLevel1.Instructions("Frame Assembly"))
                                If strFrameAssembly = "Frame Setup" Or strFrameAssembly = "Frame Knocked Down" Or strFrameAssembly = "Frame Setup and Stationary Panel(s) Installed" And Not (strPanelHinging = "Fixed") And Not (strPanelHinging = "Stationary") Then
                                    AddCrateLumberPartsAndInstructions(Common.Windows(intWindowIndex), mbomLevel1, "1103W - Sliding Patio Panel Assembly")
                                End If
                            Case "Radius and Direct Set Assembly"
                                Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                For Each bomAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomAstragal.Name.Contains("Astragal") Then
                                        ' The swing-door assembly is requested on the panel node,
                                        ' not the astragal child, once for every astragal child
                                        ' found.
                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomAstragal.Parts
                                            Add_1177W_SwingDoorAstragalAssembly(Common.Windows(intWindowIndex), mbpAstragal)
                                            If StrCenterClosure <> "" Then
                                                Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomAstragal, mbpAstragal)
                                            End If
                                        Next
                                    End If
                                Next
                            Case "Radius Door Assembly"
                                For Each mbpPanel As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpPanel, strSashProductionLine)
                                    End If
                                Next
                                For Each bomAstragal As TormeVex.MultilevelBom In mbomLevel1
                                    If bomAstragal.Name.Contains("Astragal") Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                        For Each mbpAstragal As TormeVex.MultilevelBomPart In bomAstragal.Parts
                                            Add_1177W_SwingDoorAstragalAssembly(Common.Windows(intWindowIndex), mbpAstragal)
                                            If StrCenterClosure <> "" Then
                                                Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomAstragal, mbpAstragal)
                                            End If
                                        Next
                                    End If
                                Next
                            Case "KKRON Prep"
                            Case "Double Hung Assembly"
                                Add_1201W_DoubleHungSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                            Case "Casement Assembly", "Casement Push Out Assembly"
                                Add_1194W_CasementTransomAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                            Case "Fort Collins Window and Door Assembly"
                                Add_1213F_FortCollinsDoorPanelAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                Add_1214F_FortCollinsFinalingSchedule(Common.Windows(intWindowIndex), mbomLevel1)
                        End Select

                    ElseIf mbomLevel1.Name.Contains("Sash") Then
                        ' Sash overrides apply in this order. First, non-series transoms take the
                        ' line from the attribute table. Then the bottom sash of a double hung,
                        ' single hung or sash kit on the radius line moves to the double-hung
                        ' line. Finally, the top sash of a radius-in-square-out double hung takes
                        ' the "Top Sash" line. Each override persists for the later children of
                        ' this window.
                        If strProductTreeName.Contains("Transom") And Common.Windows(intWindowIndex).SeriesName <> "VistaLuxe Collection" Then
                            strSashProductionLine = GetTransomWorkCenterFromAttributeTable(Common.Windows(intWindowIndex), "Sash")
                        End If
                        If strSashProductionLine = "Radius and Direct Set Assembly" And (strProductTreeName = "Double Hung" Or strProductTreeName = "Single Hung" Or strProductTreeName = "Sash Kits") And mbomLevel1.Name = "Sash - Bottom" Then
                            strSashProductionLine = "Double Hung Assembly"
                        End If
                        If strProductTreeName = "Double Hung" And mbomLevel1.Name = "Sash - Top" And blnThisUnitIsRadiusinSquareOut Then
                            strSashProductionLine = GetProductionLine_Units_Wood(Common.Windows(intWindowIndex), "Top Sash")
                        End If
                        Select Case strSashProductionLine
                            Case "Sliding Patio Door Assembly"
                                For Each mbpSash As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    Add_1103W_SlidingPatioPanelAssembly(Common.Windows(intWindowIndex), mbomLevel1, mbpSash)
                                    Add_1310W_SlidingDoorPanelTenoningPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpSash)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpSash, strSashProductionLine)
                                    End If
                                Next
                            Case "VistaLuxe Door Assembly"
                                Add_1112W_VistaLuxeDoorPanelAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                            ' Sashes on the three 1171W lines match this empty case and get no
                            ' sash lists, as does "KKRON Prep" below.
                            Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                            Case "Swing Door Transom Assembly"
                                For Each mbpSash As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), mbomLevel1, mbpSash)
                                    If strSashMaterial = "Extruded" Then
                                        Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpSash, strSashProductionLine)
                                    End If
                                Next
                            Case "Radius and Direct Set Assembly"
                                Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                If strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Sash Kits" Then
                                    Add_1298W_RadiusDoubleHungSubAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                                ' 1289W is added unless the window is a door, or a
                                ' non-complementary product of the tested series, or an extruded
                                ' sash that is neither the studio product nor radius-head.
                                ' Radius-in-square-out units get 1289W even when this test fails.
                                If Not CC_IsDoor(Common.Windows(intWindowIndex)) AndAlso Not (Common.Windows(intWindowIndex).SeriesName = "VistaLuxe Collection" And Not CC_IsComplementaryProducts(Common.Windows(intWindowIndex))) AndAlso Not (strSashMaterial = "Extruded" And Not (strWindowProduct = "Double/Single Hung Studio" Or CC_IsRadiusHead(Common.Windows(intWindowIndex)))) Then
                                    Add_1289W_RadiusAndDirectSetWindowSashPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                ElseIf blnThisUnitIsRadiusinSquareOut Then
                                    Add_1289W_RadiusAndDirectSetWindowSashPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                                ' For the two transom products, only extruded sash parts whose
                                ' profile is BU611 or BU612 get the door metal parts list.
                                If strWindowProduct = "Swinging Door Transom" Or strWindowProduct = "Sliding Door Transom" Then
                                    For Each mbpSash As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                        Dim strSashProfile As String = GetInstructionValues(mbpSash.Instructions("Profile"))
                                        If strSashMaterial = "Extruded" And (strSashProfile = "BU611" Or strSashProfile = "BU612") Then
                                            Add_1144W_DoorMetalPartsList(Common.Windows(intWindowIndex), mbomLevel1, mbpSash, strSashProductionLine)
                                        End If
                                    Next
                                End If
                            Case "KKRON Prep"
                            Case "Double Hung Assembly", "Sliding Window Assembly"
                                Add_1201W_DoubleHungSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                ' This reads the unit line, not the sash line. A bottom sash moved
                                ' to the double-hung line above still gets the radius double-hung
                                ' lists when the unit itself is on the radius line.
                                If (strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Sash Kits") And strProductionLine = "Radius and Direct Set Assembly" Then
                                    Add_1298W_RadiusDoubleHungSubAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                            ' Casement sashes get the sash assembly, bead-and-bars and
                            ' stops-and-covers lists. The transom list is added only for the
                            ' "Casement/Awning Transom" tree.
                            Case "Casement Assembly", "Casement Push Out Assembly"
                                If strProductTreeName = "Casement/Awning Transom" Then
                                    Add_1194W_CasementTransomAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                                Add_1312W_CasementSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                Add_1332W_CasementBeadAndBarsList(Common.Windows(intWindowIndex), mbomLevel1)
                                Add_1331W_CasementStopsAndCoversList(Common.Windows(intWindowIndex), mbomLevel1)
                            Case "Fort Collins Window and Door Assembly"
                                Add_1211F_FortCollinsWindowSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                Add_1214F_FortCollinsFinalingSchedule(Common.Windows(intWindowIndex), mbomLevel1)
                        End Select

                    ElseIf mbomLevel1.Name = "Jambliner" Or mbomLevel1.Name = "Slider Window Tracks" Then
                        ' Jambliners and slider tracks always get the balance parts list. On the
                        ' radius line, only double hung, single hung and sash-kit products add the
                        ' three radius lists; any other line gets the double-hung frame assembly.
                        Add_1270W_DoubleHungBalancePartsList(Common.Windows(intWindowIndex), mbomLevel1)
                        Select Case strProductionLine
                            Case "Radius and Direct Set Assembly"
                                If strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Sash Kits" Then
                                    Add_1298W_RadiusDoubleHungSubAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    Add_1345W_RadiusJamblinerPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                            Case Else
                                Add_1203W_DoubleHungFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                        End Select

                    ElseIf mbomLevel1.Name = "Storm Window Combination" Then
                        ' The same 1285W instruction, valued with the unit line, is added at four
                        ' levels: this node, each child, each child's Glass-named grandchildren
                        ' and their parts, and each child's own parts. Parts held directly by this
                        ' node are not tagged.
                        AddNewAssemblyInstruction(mbomLevel1, "1285W - Double Hung Combos Parts List", strProductionLine)
                        For Each bomCombination As TormeVex.MultilevelBom In mbomLevel1
                            AddNewAssemblyInstruction(bomCombination, "1285W - Double Hung Combos Parts List", strProductionLine)
                            For Each bomCombinationGlass As TormeVex.MultilevelBom In bomCombination
                                If bomCombinationGlass.Name.Contains("Glass") Then
                                    AddNewAssemblyInstruction(bomCombinationGlass, "1285W - Double Hung Combos Parts List", strProductionLine)
                                    For Each mbpGlass As TormeVex.MultilevelBomPart In bomCombinationGlass.Parts
                                        AddNewPartInstruction(mbpGlass, "1285W - Double Hung Combos Parts List", strProductionLine)
                                    Next
                                End If
                            Next
                            For Each mbpCombination As TormeVex.MultilevelBomPart In bomCombination.Parts
                                AddNewPartInstruction(mbpCombination, "1285W - Double Hung Combos Parts List", strProductionLine)
                            Next
                        Next

                    ElseIf mbomLevel1.Name.Contains("Screen") Then
                        ' Screen Only units and stand-alone screen parts switch the unit line to
                        ' "Loose Screen". The switch persists for the rest of the window, so later
                        ' accessory-pack and jambliner children see it too.
                        If strTreeOption = "Screen Only" Or CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(Common.Windows(intWindowIndex)) Then
                            strProductionLine = "Loose Screen"
                        End If
                        If strProductionLine = "Folding Door Assembly" Then
                            Add_1076W_FoldingDoorFrameAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                        ElseIf strProductionLine = "MultiSlide Door Assembly" Then
                            Add_1129W_MultiSlideDoorFrameAssemblySchedule(Common.Windows(intWindowIndex), mbomLevel1)
                        End If
                        Dim strScreen As String = GetQuestionCurrentBackEndValue(Common.Windows(intWindowIndex), "Hardware-Accessories", "Screen")
                        ' Retractable screens reuse the frame lists of their line. Swinging
                        ' screens get 1318W on any line. A retractable screen on any other line
                        ' gets no screen list here.
                        If strProductionLine = "Double Hung Assembly" And strScreen = "Retractable Screen" Then
                            Add_1203W_DoubleHungFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                        ElseIf strProductionLine = "Casement Assembly" And strScreen = "Retractable Screen" Then
                            Add_1311W_CasementFrameAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                            Add_1331W_CasementStopsAndCoversList(Common.Windows(intWindowIndex), mbomLevel1)
                        ElseIf strScreen = "Swinging Screen" Then
                            Add_1318W_SwingScreenAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                        End If

                    ElseIf mbomLevel1.Name = "Accessory Pack" Then
                        Select Case strProductionLine
                            Case "Double Hung Assembly", "Sliding Window Assembly"
                                For Each mbpAccessory As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                    ' Every accessory part gets the loose-parts list and a label.
                                    ' The first window is passed in both calls whichever window is
                                    ' being processed.
                                    Add_1233W_FinalAssemblyLoosePartsList(Common.Windows(0), mbomLevel1, mbpAccessory, strProductionLine)
                                    Add_1234W_FinalAssemblyLoosePartLabel(Common.Windows(0), mbomLevel1, mbpAccessory, strProductionLine)
                                Next
                            Case "Radius and Direct Set Assembly"
                                ' On the radius line, only double hung, single hung and sash-kit
                                ' products get the accessory lists, after the two radius
                                ' double-hung lists.
                                If strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Sash Kits" Then
                                    Add_1298W_RadiusDoubleHungSubAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    Add_1299W_RadiusDoubleHungFinalAssemblyPartsList(Common.Windows(intWindowIndex), mbomLevel1)
                                    For Each mbpAccessory As TormeVex.MultilevelBomPart In mbomLevel1.Parts
                                        Add_1233W_FinalAssemblyLoosePartsList(Common.Windows(0), mbomLevel1, mbpAccessory, strProductionLine)
                                        Add_1234W_FinalAssemblyLoosePartLabel(Common.Windows(0), mbomLevel1, mbpAccessory, strProductionLine)
                                    Next
                                End If
                        End Select

                    ElseIf mbomLevel1.Name = "Glass" AndAlso CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(Common.Windows(intWindowIndex)) Then
                        ' A stand-alone glass child's work center becomes "Loose Glass Only", and
                        ' the final step also pushes it to the child's own children. The second
                        ' instruction points the Releasing View at the 2036W instruction added
                        ' just before it.
                        miInstruction_WorkcenterSash.Value = "Loose Glass Only"
                        AddNewAssemblyInstruction(mbomLevel1, "2036W - Bradedor Loose Glass", "Loose Glass")
                        AddNewAssemblyInstruction(mbomLevel1, "Releasing View", "2036W - Bradedor Loose Glass")
                    End If

                    ' This grandchild scan runs for every child, whatever branch matched above, so
                    ' bars and glass under frames, screens or storm combinations are handled too.
                    For Each bomGrille As TormeVex.MultilevelBom In mbomLevel1
                        ' A bar child must also contain "Interior" or "Exterior" in its name. One
                        ' containing neither gets no bar lists.
                        If bomGrille.Name.Contains("Grille Bars") Or bomGrille.Name.Contains("PDL Bars") Or bomGrille.Name.Contains("Wood Removable Bars") Then
                            If bomGrille.Name.Contains("Interior") Then
                                For Each mbpInteriorBar As TormeVex.MultilevelBomPart In bomGrille.Parts
                                    If strGrilleType = "Performance Divided Lites" Then
                                        ' The interior part type starts as wood. It becomes PVC
                                        ' when the part ID is "PVCPDLBarGrid" or when its Part
                                        ' Class is "PVC Component". The Part Class test runs after
                                        ' the line-specific Select, just before the list is added.
                                        Dim strInteriorPartType As String = "Wood Interior"
                                        If mbpInteriorBar.ID = "PVCPDLBarGrid" Then
                                            strInteriorPartType = "PVC Interior"
                                        End If
                                        ' On the double-hung and sliding lines, the PDL parts list
                                        ' is skipped when the species is not Pine, or when the
                                        ' profile is one of the six listed and the model differs
                                        ' from the one named. Sash Only or Sash Kits clears the
                                        ' skip. For example, an Oak bar with profile 5850 on
                                        ' another model is skipped, unless the tree option is
                                        ' "Sash Only".
                                        Dim blnSkipPDLPartsList As Boolean = False
                                        Select Case strSashProductionLine
                                            Case "Double Hung Assembly", "Sliding Window Assembly"
                                                Dim strBarProfile As String = GetInstructionValues(mbpInteriorBar.Instructions("Profile"))
                                                If GetInstructionValues(mbpInteriorBar.Instructions("Species")) <> "Pine" Then
                                                    blnSkipPDLPartsList = True
                                                End If
                                                Select Case strBarProfile
                                                    Case "5850", "5851", "5852", "5854", "5856", "5847"
                                                        If strModel <> "Majesta" Then
                                                            blnSkipPDLPartsList = True
                                                        End If
                                                End Select
                                                If strTreeOption = "Sash Only" Or strWindowProduct = "Sash Kits" Then
                                                    blnSkipPDLPartsList = False
                                                End If
                                            Case "Radius and Direct Set Assembly"
                                                ' Radius-line bars get the 1186W list on the grille
                                                ' node unless the grilles are assembled in the
                                                ' radius department. This is separate from the skip
                                                ' flag, which stays False on this line.
                                                If Not CheckIfGrillesAssembledInRadiusDepartment(Common, Common.Windows(intWindowIndex), bomGrille) Then
                                                    Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(intWindowIndex), bomGrille)
                                                End If
                                        End Select
                                        If GetInstructionValues(mbpInteriorBar.Instructions("Part Class")) = "PVC Component" Then
                                            strInteriorPartType = "PVC Interior"
                                        End If
                                        If Not blnSkipPDLPartsList Then
                                            Add_1168W_WoodExteriorPDLPartsList(Common.Windows(intWindowIndex), bomGrille, mbpInteriorBar, strInteriorPartType)
                                        End If
                                        ' This sash-assembly step runs once per interior bar. On
                                        ' the swing-door transom line, a non-direct-set unit
                                        ' therefore adds the panel assembly for every grille part,
                                        ' once for each bar.
                                        Select Case strSashProductionLine
                                            Case "Swing Door Transom Assembly"
                                                If CSSharedFunctions.CC_IsDirectSet(Common.Windows(intWindowIndex)) Then
                                                    Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomGrille)
                                                Else
                                                    For Each mbpGrillePart As TormeVex.MultilevelBomPart In bomGrille.Parts
                                                        Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpGrillePart)
                                                    Next
                                                End If
                                            Case "Double Hung Assembly", "Sliding Window Assembly"
                                                Add_1201W_DoubleHungSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                            Case "Casement Assembly"
                                                Add_1312W_CasementSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                                Add_1332W_CasementBeadAndBarsList(Common.Windows(intWindowIndex), mbomLevel1)
                                            Case "Radius Door Assembly"
                                                Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpInteriorBar)
                                        End Select
                                    ElseIf strGrilleType = "Wood Removable" Then
                                        ' Wood removable bars get the wood grille list. They also
                                        ' change the work center of the whole second-level child,
                                        ' and so of its children, to "Wood Grille Assembly".
                                        Add_1091W_WoodGrilleAssemblyPartsList(Common.Windows(intWindowIndex), bomGrille, mbpInteriorBar, strSashProductionLine)
                                        miInstruction_WorkcenterSash.Value = "Wood Grille Assembly"
                                    ElseIf strGrilleType = "True Divided Lites" Then
                                        Add_1102W_CutliteAssemblyPartsList(Common.Windows(intWindowIndex), bomGrille, mbpInteriorBar, strSashProductionLine)
                                    End If
                                Next
                            ElseIf bomGrille.Name.Contains("Exterior") Then
                                For Each mbpExteriorBar As TormeVex.MultilevelBomPart In bomGrille.Parts
                                    If strGrilleType = "Performance Divided Lites" Then
                                        ' Exterior PDL wood parts get only the PDL list. Other
                                        ' parts are typed aluminum, or PVC when their Part Type
                                        ' contains "PVC", and also get the pull and systematix cut
                                        ' lists plus a line-specific assembly list.
                                        If GetInstructionValues(mbpExteriorBar.Instructions("Part Class")) = "Wood Part" Then
                                            Add_1168W_WoodExteriorPDLPartsList(Common.Windows(intWindowIndex), bomGrille, mbpExteriorBar, "Wood Exterior")
                                        Else
                                            Dim strExteriorPartType As String = "Aluminum Exterior"
                                            If GetInstructionValues(mbpExteriorBar.Instructions("Part Type")).Contains("PVC") Then
                                                strExteriorPartType = "PVC Exterior"
                                            End If
                                            Add_1168W_WoodExteriorPDLPartsList(Common.Windows(intWindowIndex), bomGrille, mbpExteriorBar, strExteriorPartType)
                                            Add_1088W_PullExteriorLinealPDLBars(Common.Windows(intWindowIndex), bomGrille, mbpExteriorBar, strSashProductionLine)
                                            Add_1092W_ExteriorPDLSystematixCutPartsList(Common.Windows(intWindowIndex), bomGrille, mbpExteriorBar, strSashProductionLine)
                                            Select Case strSashProductionLine
                                                Case "Swing Door Transom Assembly"
                                                    If CSSharedFunctions.CC_IsDirectSet(Common.Windows(intWindowIndex)) Then
                                                        Add_1173W_SwingDoorAssembly(Common.Windows(intWindowIndex), bomGrille)
                                                    Else
                                                        For Each mbpGrillePart As TormeVex.MultilevelBomPart In bomGrille.Parts
                                                            Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpGrillePart)
                                                        Next
                                                    End If
                                                Case "Double Hung Assembly", "Sliding Window Assembly"
                                                    Add_1201W_DoubleHungSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                                Case "Casement Assembly"
                                                    Add_1312W_CasementSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                                Case "Radius Door Assembly"
                                                    Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpExteriorBar)
                                                Case "Radius and Direct Set Assembly"
                                                    If Not CheckIfGrillesAssembledInRadiusDepartment(Common, Common.Windows(intWindowIndex), bomGrille) Then
                                                        Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(intWindowIndex), bomGrille)
                                                    End If
                                            End Select
                                        End If
                                    ElseIf strGrilleType = "True Divided Lites" Then
                                        Add_1102W_CutliteAssemblyPartsList(Common.Windows(intWindowIndex), bomGrille, mbpExteriorBar, strSashProductionLine)
                                    End If
                                Next
                            End If
                        ElseIf bomGrille.Name.Contains("Glass") Then
                            ' Glass move labels go to every glass child except those on the
                            ' double-hung, sliding and two casement lines.
                            If strSashProductionLine <> "Double Hung Assembly" And strSashProductionLine <> "Sliding Window Assembly" And strSashProductionLine <> "Casement Assembly" And strSashProductionLine <> "Casement Push Out Assembly" Then
                                Add_1159W_GlassMoveLabel(Common.Windows(intWindowIndex), bomGrille)
                            End If
                            ' Glass Only changes the unit line to "Loose Glass" for the rest of
                            ' this window. It also changes the enclosing child's work center and
                            ' tags this glass child with the 2036W and Releasing View
                            ' instructions.
                            If strTreeOption = "Glass Only" Then
                                strProductionLine = "Loose Glass"
                                miInstruction_WorkcenterSash.Value = "Loose Glass Only"
                                AddNewAssemblyInstruction(bomGrille, "2036W - Bradedor Loose Glass", "Loose Glass")
                                AddNewAssemblyInstruction(bomGrille, "Releasing View", "2036W - Bradedor Loose Glass")
                            End If
                            ' On the two 1171W window lines, Continue For skips the remaining
                            ' glass routing for this grandchild. The label and loose-glass steps
                            ' above still apply.
                            If strSashProductionLine = "VistaLuxe Window Assembly" Or strSashProductionLine = "Bradedor VistaLuxe Oversized" Then
                                Continue For
                            End If
                            If strSashProductionLine = "Exterior Door Assembly" Then
                                For Each mbpGlass As TormeVex.MultilevelBomPart In bomGrille.Parts
                                    Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpGlass)
                                Next
                            ElseIf strSashProductionLine = "MultiSlide Door Assembly" Then
                                For Each mbpGlass As TormeVex.MultilevelBomPart In bomGrille.Parts
                                    Add_1105W_MultiSlideDoorPanelsPartsList(Common.Windows(intWindowIndex), bomGrille, mbpGlass)
                                Next
                            ElseIf strSashProductionLine = "Folding Door Assembly" Then
                                For Each mbpGlass As TormeVex.MultilevelBomPart In bomGrille.Parts
                                    Add_1078W_FoldingDoorPanelsPartsList(Common.Windows(intWindowIndex), bomGrille, mbpGlass)
                                Next
                            ElseIf strSashProductionLine = "Swing Door Transom Assembly" Then
                                If Not CSSharedFunctions.CC_IsDirectSet(Common.Windows(intWindowIndex)) Then
                                    For Each mbpGlass As TormeVex.MultilevelBomPart In bomGrille.Parts
                                        Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpGlass)
                                    Next
                                End If
                            ElseIf strSashProductionLine = "Radius and Direct Set Assembly" Then
                                ' Radius-line glass gets the 1186W list unless the unit is a
                                ' corner unit with loose glass.
                                If Not CSSharedFunctions.CC_IsCornerUnitWithLooseGlass(Common.Windows(intWindowIndex)) Then
                                    Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(intWindowIndex), bomGrille)
                                End If
                            ElseIf strSashProductionLine = "Radius Door Assembly" Then
                                For Each mbpGlass As TormeVex.MultilevelBomPart In bomGrille.Parts
                                    Add_1222W_SwingDoorPanelAssembly(Common.Windows(intWindowIndex), bomGrille, mbpGlass)
                                Next
                            ElseIf strSashProductionLine = "Double Hung Assembly" Or strSashProductionLine = "Sliding Window Assembly" Then
                                Add_1201W_DoubleHungSashAssembly(Common.Windows(intWindowIndex), bomGrille)
                            ElseIf strSashProductionLine = "Casement Assembly" Or strSashProductionLine = "Casement Push Out Assembly" Then
                                ' For casement lines, the sash and transom lists are requested on
                                ' the enclosing second-level child, not on the glass node.
                                If strProductTreeName = "Casement/Awning Transom" Then
                                    Add_1194W_CasementTransomAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                                End If
                                Add_1312W_CasementSashAssembly(Common.Windows(intWindowIndex), mbomLevel1)
                            End If
                        End If
                    Next

                    ' The value is empty only when the sash line was empty and no loose-glass or
                    ' wood-grille assignment happened. The same instruction object is added to
                    ' this child and to each of its direct children.
                    If miInstruction_WorkcenterSash.Value <> "" Then
                        mbomLevel1.Instructions.Add(miInstruction_WorkcenterSash)
                        For Each bomChild As TormeVex.MultilevelBom In mbomLevel1
                            bomChild.Instructions.Add(miInstruction_WorkcenterSash)
                        Next
                    End If
                Next
            Next
        Next

        ' The second pass walks the top-level nodes of the shared wrapping BOM in Common, apart
        ' from the per-window BOMs above. It reuses the flags and the last value of
        ' strProductionLine left by the first pass.
        For intMBOMIndex As Integer = 0 To Common.MultiLevelBOM.Count - 1

            Dim mbomUnit As TormeVex.MultilevelBom
            Dim strReplacementBlindStop As String
            mbomUnit = Common.MultiLevelBOM.Item(intMBOMIndex)
            Dim strWorkCenterWrap As String
            ' Each wrapping node gets its own wrapping production line. Both its work center and
            ' its production line instruction start from this value.
            strWorkCenterWrap = GetProductionLine_Wrapping_Wood(Common, mbomUnit)
            ' The blind-stop answer for the wrapping pass is always read from the first window.
            strReplacementBlindStop = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Radius Blind Stop/Casing")

            ' Nodes with an empty name are skipped entirely and get no instructions.
            If mbomUnit.Name <> "" Then

                ' Only the Bow/Bay case changes the work center. The production line value is set
                ' again only in the parent case, to the same wrapping line. Either instruction is
                ' added at the end only if it is non-empty and not already present.
                Dim miInstruction_WorkCenter As New MultilevelBomInstruction("Work Center", strWorkCenterWrap)
                Dim miInstruction_Production_Line As New MultilevelBomInstruction("Production Line", strWorkCenterWrap)

                Dim strProductTreeName As String = CustomString("ReturnProductTreeName", Nothing, Common.Windows(0))
                Dim strMBOMName As String = mbomUnit.Name
                ' Any name containing "Extension Jamb" is mapped to "Extension Jambs" so all
                ' variants share the casing case. mbomUnit.Name keeps the full name, which the
                ' later Contains tests rely on.
                If mbomUnit.Name.Contains("Extension Jamb") Then
                    strMBOMName = "Extension Jambs"
                End If

                Select Case strMBOMName

                    Case "Mull Components"
                        miInstruction_WorkCenter.Value = strWorkCenterWrap

                        If mbomUnit.Name = "Mull Components" Then
                            Dim blnAllProductsOnAVLField As String = True
                            Dim blnAtleastOnVLFieldMull As String = False
                            ' Each child under Mull Components is one attached mull. Each gets the
                            ' spread-mull ladders list for every part, and then a frame list
                            ' chosen by its own wrapping production line.
                            For Each attachedMBOM As TormeVex.MultilevelBom In mbomUnit
                                Dim mpyCurrentMull As String = ""
                                Dim strSashWindowProductionLineMull As String
                                strSashWindowProductionLineMull = GetProductionLine_Wrapping_Wood(Common, attachedMBOM)
                                ' A missing Mull Type instruction leaves the type empty, which
                                ' counts as not a field mull.
                                If Not attachedMBOM.Instructions("Mull Type") Is Nothing Then
                                    mpyCurrentMull = attachedMBOM.Instructions("Mull Type").Value
                                End If
                                If mpyCurrentMull = "FieldMull" Then
                                    blnAtleastOnVLFieldMull = True
                                Else
                                    blnAllProductsOnAVLField = False
                                End If
                                Dim mbpToAssign As TormeVex.MultilevelBomPart
                                For Each mbpToAssign In attachedMBOM.Parts
                                    Add_1069W_SpreadMull_LaddersPartList(Common.Windows(0), attachedMBOM, mbpToAssign)
                                Next

                                ' Field mulls are routed only on the radius line. For example, a
                                ' field mull on "Casement Assembly" gets only the ladders list,
                                ' while the same mull on the radius line also gets 1186W. Any
                                ' other mull type is routed on every listed line.
                                If mpyCurrentMull <> "FieldMull" Or strSashWindowProductionLineMull = "Radius and Direct Set Assembly" Then
                                    If strSashWindowProductionLineMull = "Sliding Patio Door Assembly" Then
                                        Add_1104W_SlidingPatioFrameAssemblySchedule(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "VistaLuxe Window Assembly" Or strSashWindowProductionLineMull = "Bradedor VistaLuxe Oversized" Then
                                        Add_1165W_VistaLuxeMullPartsList(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "VistaLuxe Door Assembly" Then
                                        Add_1165W_VistaLuxeMullPartsList(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "Exterior Door Assembly" Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "Swing Door Transom Assembly" Then
                                        Add_1173W_SwingDoorAssembly(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull.Contains("Radius Door Assembly") Then
                                        Add_1228W_RadiusDoorFrameAssembly(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "Radius and Direct Set Assembly" Then
                                        Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "Double Hung Assembly" Or strSashWindowProductionLineMull = "Sliding Window Assembly" Then
                                        Add_1203W_DoubleHungFrameAssembly(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "Casement Assembly" Or strSashWindowProductionLineMull = "Casement Push Out Assembly" Then

                                        If strProductTreeName = "Casement/Awning Transom" Then
                                            Add_1194W_CasementTransomAssembly(Common.Windows(0), attachedMBOM)
                                        End If
                                        Add_1311W_CasementFrameAssembly(Common.Windows(0), attachedMBOM)

                                        Add_1330W_CasementExtensionJambsAndCasingList(Common.Windows(0), attachedMBOM)
                                    ElseIf strSashWindowProductionLineMull = "Fort Collins Window and Door Assembly" Then
                                        Add_1210F_FortCollinsWindowFrameAssembly(Common.Windows(0), attachedMBOM)

                                    End If
                                End If
                            Next
                            ' This checks the whole node's wrapping line, not each mull's. On the
                            ' three 1171W lines, the node gets the 1165W mull list and the 1171W
                            ' packing list once after all mulls.
                            If strWorkCenterWrap = "VistaLuxe Window Assembly" Or strWorkCenterWrap = "VistaLuxe Door Assembly" Or strWorkCenterWrap = "Bradedor VistaLuxe Oversized" Then
                                Add_1165W_VistaLuxeMullPartsList(Common.Windows(0), mbomUnit)
                                Add_1171W_VistaLuxePartsPackingList(Common.Windows(0), mbomUnit)
                            End If

                        End If

                    Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs", "Exterior Packaging"
                        miInstruction_WorkCenter.Value = strWorkCenterWrap

                        ' The jambs and interior-casing answers are read from the parent wrapping
                        ' of Windows(0), not from the node.
                        Dim strJambsAppliedInFactory As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")

                        Dim strShipLooseExt As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
                        Dim strShipLooseInt As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
                        Dim strApplyInteriorCasingFromBackEnd As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories")
                        Dim strApplyExteriorCasingFromBackEnd As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
                        Dim blnApplyCasing As Boolean = False
                        ' Extension jambs count as applied casing when jambs are not
                        ' factory-applied on a tree outside Bay and Bow, or are on component
                        ' back-order. Multi-slide units never count.
                        If strMBOMName = "Extension Jambs" And ((strJambsAppliedInFactory = "No" And Not strProductTreeName.Contains("Bay") And Not strProductTreeName.Contains("Bow")) Or strJambsAppliedInFactory = "Component Back-Order") And Not blnThisUnitIsAMultiSlide Then
                            blnApplyCasing = True
                        End If
                        If strMBOMName = "Exterior Casing/Accessories" Then
                            ' Despite its name, the flag is set when any part is not marked Ship
                            ' Loose "Yes". Exterior casing therefore counts as applied only when
                            ' every part is marked "Yes", which includes a node with no parts.
                            Dim blnIsAnyExteriorCasingPartsShipLoose As Boolean = False
                            For Each mbpPart As TormeVex.MultilevelBomPart In mbomUnit.Parts
                                Dim strShipLoose As String = GetInstructionValues(mbpPart.Instructions("Ship Loose"))
                                If strShipLoose <> "Yes" Then
                                    blnIsAnyExteriorCasingPartsShipLoose = True
                                End If

                            Next
                            If Not blnIsAnyExteriorCasingPartsShipLoose Then
                                blnApplyCasing = True
                            End If
                        End If
                        ' Interior casing counts as applied when the back end answers "No" or
                        ' "Component Back-Order" to applying it.
                        If strMBOMName = "Interior Casing/Accessories" And (strApplyInteriorCasingFromBackEnd = "No" Or strApplyInteriorCasingFromBackEnd = "Component Back-Order") Then
                            blnApplyCasing = True
                        End If

                        ' Casing nodes are routed to frame lists only when the casing does not
                        ' count as applied. The two radius lines are routed in either case.
                        If Not blnApplyCasing Or strWorkCenterWrap = "Radius and Direct Set Assembly" Or strWorkCenterWrap = "Radius Door Assembly" Then
                            Select Case strWorkCenterWrap
                                Case "Folding Door Assembly"
                                    Add_1076W_FoldingDoorFrameAssemblySchedule(Common.Windows(0), mbomUnit)
                                Case "Sliding Patio Door Assembly"
                                    Add_1104W_SlidingPatioFrameAssemblySchedule(Common.Windows(0), mbomUnit)
                                Case "MultiSlide Door Assembly"
                                    Add_1129W_MultiSlideDoorFrameAssemblySchedule(Common.Windows(0), mbomUnit)
                                Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                    Add_1171W_VistaLuxePartsPackingList(Common.Windows(0), mbomUnit)
                                Case "VistaLuxe Door Assembly"
                                    ' On the door line, exterior casing and packaging get the
                                    ' 1111W door parts list, and extension jambs get 1164W. Every
                                    ' casing node on this line then gets the 1171W packing list.
                                    If mbomUnit.Name = "Exterior Casing/Accessories" Or mbomUnit.Name = "Exterior Packaging" Then
                                        Add_1111W_VistaLuxeDoorPartsList(Common.Windows(0), mbomUnit)
                                    ElseIf mbomUnit.Name.Contains("Extension Jambs") Then
                                        Add_1164W_VistaLuxeExtensionJambPartsList(Common.Windows(0), mbomUnit)
                                    End If
                                    Add_1171W_VistaLuxePartsPackingList(Common.Windows(0), mbomUnit)

                                Case "Exterior Door Assembly"
                                    Add_1173W_SwingDoorAssembly(Common.Windows(0), mbomUnit)
                                Case "Swing Door Transom Assembly"

                                    Add_1173W_SwingDoorAssembly(Common.Windows(0), mbomUnit)
                                Case Is = "Radius Door Assembly"
                                    Add_1228W_RadiusDoorFrameAssembly(Common.Windows(0), mbomUnit)
                                Case "Radius and Direct Set Assembly"
                                    Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(0), mbomUnit)
                                Case "Double Hung Assembly", "Sliding Window Assembly"
                                    Add_1203W_DoubleHungFrameAssembly(Common.Windows(0), mbomUnit)
                                Case "Casement Assembly", "Casement Push Out Assembly"

                                    If strProductTreeName = "Casement/Awning Transom" Then
                                        Add_1194W_CasementTransomAssembly(Common.Windows(0), mbomUnit)
                                    End If
                                    Add_1311W_CasementFrameAssembly(Common.Windows(0), mbomUnit)
                                    Add_1330W_CasementExtensionJambsAndCasingList(Common.Windows(0), mbomUnit)
                            End Select
                        End If

                    Case "Accessory Pack"

                        ' strProductionLine still holds the last window's unit line from the first
                        ' pass, including any loose-screen or loose-glass override. That is the
                        ' value the accessory-pack lists receive here.
                        If strWorkCenterWrap = "Folding Door Assembly" Then
                            For Each mbpAccessoryPackPart As TormeVex.MultilevelBomPart In mbomUnit.Parts
                                Add_1080W_FoldingDoorAccessoryPackPartsList(Common.Windows(0), mbomUnit, mbpAccessoryPackPart, strProductionLine)
                            Next
                        ElseIf strWorkCenterWrap = "MultiSlide Door Assembly" Then
                            For Each mbpAccessoryPackPart As TormeVex.MultilevelBomPart In mbomUnit.Parts
                                Add_1133W_MultiSlideDoorAccessoryPackPartsList(Common.Windows(0), mbomUnit, mbpAccessoryPackPart, strProductionLine)
                            Next
                        End If
                    Case "Bow/Bay Accessories"

                        ' Bow and bay accessories always get this fixed work center, whatever the
                        ' wrapping line.
                        miInstruction_WorkCenter.Value = "Vinyl Specials - Bow & Bay"

                    Case "Parent Window Assembly Instructions"
                        ' With a wrapping line, the parent node gets mull-type instructions and
                        ' the combined size instructions. The mull summary and category are added
                        ' below even when the line is empty.
                        If Not strWorkCenterWrap = "" Then
                            miInstruction_Production_Line.Value = strWorkCenterWrap

                            AddMullTypeInstructions_Wood(Common, smgCurrentSMG, mbomUnit)
                            ' Both width and height instructions must exist. Their values are
                            ' joined with " X ", so "36 1/2" and "48" give "36 1/2 X 48".
                            If Not mbomUnit.Instructions("Overall Frame Width (Fractional Inches)") Is Nothing And Not mbomUnit.Instructions("Overall Frame Height (Fractional Inches)") Is Nothing Then
                                Dim strBoxSize As String = mbomUnit.Instructions("Overall Frame Width (Fractional Inches)").Value & " X " & mbomUnit.Instructions("Overall Frame Height (Fractional Inches)").Value
                                AddNewAssemblyInstruction(mbomUnit, "Overall Box Size", strBoxSize)
                            End If
                            If Not mbomUnit.Instructions("Overall Unit Dimension Width (Fractional Inches)") Is Nothing And Not mbomUnit.Instructions("Overall Unit Dimension Height (Fractional Inches)") Is Nothing Then
                                Dim strOverallDimension As String = mbomUnit.Instructions("Overall Unit Dimension Width (Fractional Inches)").Value & " X " & mbomUnit.Instructions("Overall Unit Dimension Height (Fractional Inches)").Value
                                AddNewAssemblyInstruction(mbomUnit, "Overall Unit Dimension", strOverallDimension)
                                ' The shipping-manifest instruction is added only when the
                                ' dev-server check passes for the first window. It reuses the
                                ' overall dimension text.
                                If CSSharedFunctions.CC_IsUserOnDevServer(Common.Windows(0)) Then
                                    AddNewAssemblyInstruction(mbomUnit, "1046K - Shipping Manifest", strOverallDimension)
                                End If


                                If strWorkCenterWrap = "Fort Collins Window and Door Assembly" Then
                                    AddNewAssemblyInstruction(mbomUnit, "1018F - Move Labels", "TBD")
                                End If
                            End If


                        End If
                        AddMullSummaryInstruction_Wood(Common, smgCurrentSMG, mbomUnit)
                        AddMullingCategoryInstruction_Wood(Common, smgCurrentSMG, mbomUnit)
                    Case Else
                        If mbomUnit.Name.StartsWith("Sill") Then
                            Dim strOverallBoxSize As String = ""
                            ' The sill's box size is copied from the parent node only when that
                            ' node is item 0. Because item 0 is processed earlier in this same
                            ' loop, its "Overall Box Size" instruction has already been added by
                            ' the time a sill is reached.
                            If Common.MultiLevelBOM IsNot Nothing AndAlso Common.MultiLevelBOM.Count > 0 AndAlso Common.MultiLevelBOM.Item(0).Name = "Parent Window Assembly Instructions" Then
                                strOverallBoxSize = GetInstructionValues(Common.MultiLevelBOM.Item(0).Instructions("Overall Box Size"))
                                AddNewAssemblyInstruction(mbomUnit, "Overall Box Size", strOverallBoxSize)
                            End If

                            ' The flag becomes True when any WID in the group is in the tested
                            ' series and its IsComplementaryProducts custom value is 0.
                            Dim blnIsVistaLuxeComplementaryProducts As Boolean = False
                            If smgCurrentSMG IsNot Nothing Then
                                For Each wid As AWindow In smgCurrentSMG.WIDs
                                    If wid.SeriesName = "VistaLuxe Collection" Then
                                        If CustomValue("IsComplementaryProducts", Common, wid) = 0 Then
                                            blnIsVistaLuxeComplementaryProducts = True
                                        End If
                                    End If
                                Next
                            End If
                            ' And binds tighter than Or, so this is exterior-door wrapping Or
                            ' (first window outside the tested series And one of the two
                            ' swinging-door tree names). Either way, the sill gets the swing-door
                            ' assembly and per-part sill lists.
                            If strWorkCenterWrap = "Exterior Door Assembly" Or Common.Windows(0).SeriesName <> "VistaLuxe Collection" And (strProductTreeName = "Exterior Swinging Door" Or strProductTreeName = "Commercial Swinging Door") Then
                                Add_1173W_SwingDoorAssembly(Common.Windows(0), mbomUnit)
                                For Each mbpSill As TormeVex.MultilevelBomPart In mbomUnit.Parts
                                    Add_1174W_SwingDoorSillAssembly(Common.Windows(0), mbpSill)
                                Next
                            ElseIf strWorkCenterWrap = "VistaLuxe Door Assembly" Or strWorkCenterWrap = "VistaLuxe Window Assembly" Or strWorkCenterWrap = "Bradedor VistaLuxe Oversized" Or (strWorkCenterWrap = "Radius and Direct Set Assembly" And (blnIsVistaLuxeComplementaryProducts)) Then
                                Add_1173W_SwingDoorAssembly(Common.Windows(0), mbomUnit)
                                For Each mbpSill As TormeVex.MultilevelBomPart In mbomUnit.Parts
                                    Add_1174W_SwingDoorSillAssembly(Common.Windows(0), mbpSill)
                                Next
                                Add_1171W_VistaLuxePartsPackingList(Common.Windows(0), mbomUnit)
                            End If
                        End If

                End Select

                Dim blnDisplayParentSize As Boolean = False
                If mbomUnit.Name = "Exterior Casing/Accessories" Or mbomUnit.Name.Contains("Extension Jambs") Then
                    'Added for Radius and direct set
                    Dim blnHeritageDirectSet As Boolean = Common.Windows(0).SeriesName = "Heritage Series" And mbomUnit.Name = "Exterior Casing/Accessories" And strWorkCenterWrap = "Radius and Direct Set Assembly"
                    Dim blnUltraDirectSet As Boolean = Common.Windows(0).SeriesName = "Ultra Series" And mbomUnit.Name = "Exterior Casing/Accessories" And strWorkCenterWrap = "Radius and Direct Set Assembly"
                    ' These flags reflect every window from the first pass. Any radius-head or
                    ' geometric window, or the named series on the radius line, adds 1186W to
                    ' casing and extension-jamb nodes, unless a radius box was seen or the
                    ' wrapping line is the 1171W window line.
                    If (blnDirectSet Or blnTransom Or blnHeritageDirectSet) And Not blnRadiusBox And Not strWorkCenterWrap = "VistaLuxe Window Assembly" Then
                        Add_1186W_RadiusDirectSetInteriorPartsList(Common.Windows(0), mbomUnit)
                    End If
                    ' And binds tighter than Or, so the 1288W frame list is added for the first
                    ' tested series on the radius line whatever the blind-stop answer. For the
                    ' second tested series it needs the blind-stop answer "Yes".
                    If blnHeritageDirectSet Or blnUltraDirectSet And strReplacementBlindStop = "Yes" Then
                        Add_1288W_RadiusAndDirectSetWindowFramePartsList(Common.Windows(0), mbomUnit)
                    End If
                ElseIf mbomUnit.Name = "Mull Components" Then
                    ' Mull components on the radius line get the 1288W frame list in addition to
                    ' any per-mull lists added above.
                    If strWorkCenterWrap = "Radius and Direct Set Assembly" Then
                        Add_1288W_RadiusAndDirectSetWindowFramePartsList(Common.Windows(0), mbomUnit)
                    End If
                End If
                ' The work center is added only when it is non-empty and the node has no
                ' instruction of that name yet. An instruction added earlier by a helper therefore
                ' stays, and this one is dropped.
                If Not miInstruction_WorkCenter.Value = "" And mbomUnit.Instructions(miInstruction_WorkCenter.Name) Is Nothing Then
                    mbomUnit.Instructions.Add(miInstruction_WorkCenter)
                End If

                If Not miInstruction_Production_Line.Value = "" And mbomUnit.Instructions(miInstruction_Production_Line.Name) Is Nothing Then
                    mbomUnit.Instructions.Add(miInstruction_Production_Line)
                End If

            End If

        Next
        ' These order-wide instructions come after every node in both passes has been routed.
        Add_1016W_ShippingLabel(Common)
        AddBradedorNetDollarsInstruction(Common, smgCurrentSMG)
        AddReleaseDepartmentInstruction(Common)
    End Sub

End Class

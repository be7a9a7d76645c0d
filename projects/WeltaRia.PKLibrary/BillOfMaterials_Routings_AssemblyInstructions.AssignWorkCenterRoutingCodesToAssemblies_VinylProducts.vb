' Assigns work-center routing codes, labor hours, instructions and expensed parts to the
' multilevel bills of material of a vinyl order, first for each unit and then for the wrapping
' that holds the units. For every window and each of its top-level BOMs, configuration answers and
' CC_ predicate results pick a final-assembly route. A loop over the BOM's subassemblies then
' picks sub-assembly, paint, glass, screen, grille and cut-part routes. A second pass over the
' wrapping-level BOMs routes casing, extension jamb, mull, bow/bay and parent-instruction
' assemblies and adds their labor. Several inputs, such as the series name, the vinyl test and
' every wrapping answer, are read once from the first window and applied to all units, so
' Common.Windows must hold at least one window.
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.CommonConstants

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Changes the BOMs held by Common in place and returns nothing. Route codes are appended
    ''' through BOM_AddRouteCodes to each assembly's Routing list. Labor is usually recorded twice
    ''' with the same hours, as a labor-and-overhead part and as a Labor instruction. The unit pass
    ''' has to stay ahead of the wrapping pass, because the wrapping pass may overwrite
    ''' InteriorFinishAns with "Yes"; running it first would change which unit subassemblies go to
    ''' the paint shop.
    ''' </summary>
    Public Sub AssignWorkCenterRoutingCodesToAssemblies_VinylProducts(ByVal Common As VSACommon)
        Dim ESubMullGroup As MullHelpers.SubMullGroup
        ' The sub-mull group is taken from the first window and used only in the wrapping pass,
        ' where it decides whether the wrapping is treated as geometric or radius when accessory
        ' parts are checked.
        ESubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' The exterior coating answer is used only for the bow/bay accessories assembly. The
        ' interior finish answer drives paint-shop routing of unit subassemblies and wrapping
        ' assemblies, and the extension jamb finishes can later force it to "Yes".
        Dim ExteriorCoatingAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True, "")
        Dim InteriorFinishAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Finish", True, "")

        ' Taken from the first window and applied to every unit in the loop. Tests that read
        ' Common.Windows(iWindow).SeriesName use each unit's own series instead, so the two kinds
        ' of test can differ from unit to unit.
        Dim strSeriesType = Common.Windows(0).SeriesName.ToString

        ' The whole unit pass is gated on this first-window result. When it is False, no window
        ' gets any route, labor or expensed part, but the wrapping pass below still runs.
        Dim bIsVinyl = CC_IsVinyl(Common.Windows(0))
        ' These three bay/bow flags also come from the first window. They steer the specials
        ' routing of casement and hung subassemblies and choose the line for the bow/bay
        ' accessories assembly.
        Dim bIsCasementBow = CC_IsCasementBow(Common.Windows(0))
        Dim bIsCasementBay = CC_IsCasementBay(Common.Windows(0))
        Dim bIsDoubleHungBay = CC_IsDoubleHungBay(Common.Windows(0))

        ' The display unit answer is read from the parent wrapping. Tabletop or wall display adds
        ' a display route to each unit BOM, and wall display also adds a releasing view to the
        ' parent instructions.
        Dim CasingJambsTrim_DisplayUnit = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")
        Dim UnitModel = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", False, "")

        ' Used only in the mull routing rule near the end, where Teutonic Series mulls skip the
        ' specials route when this is True.
        Dim bIsUserOnDevServer = CC_IsUserOnDevServer(Common.Windows(0))
        ' These sliding door flags come from the first window and are separate from the per-unit
        ' bIsSlidingDoor read in the loop. They choose between the door and window routes for
        ' Teutonic/Forgent units and split external vendor units into two branches.
        Dim IsSlidingDoor = CC_IsFSCSlidingDoor(Common.Windows(0))
        Dim IsSlidingDoorTransomCombination = CC_IsFSCSlidingDoorTransom(Common.Windows(0))

        ' Set only after the unit pass, when the installation prep answer mentions a frame
        ' expander and the exterior casing answer is "No Casing". It sends frame expander parts of
        ' Teutonic/Forgent casing assemblies to the cut parts route.
        Dim bIsFrameExpander_ExteriorNoCasing As Boolean = False
        ' Read once for the whole wrapping. Text containing "Drill" marks drill prep for external
        ' vendor units, and text containing "Frame Expander" feeds the flag above.
        Dim InstallationPrepAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True, "")
        Dim UnitProductTreeName As String
        Dim UnitProductName As String
        Dim bIsExternalVendorUnit As Boolean
        Dim bIsVinylDirectSet As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsSingleSlider As Boolean
        Dim bIsPictureSlider As Boolean
        Dim bIsRadiusHead As Boolean
        Dim bIsGeometric As Boolean
        Dim bIsBarnSash As Boolean
        Dim bIsImpact As Boolean
        Dim bIsDirectSet As Boolean
        Dim bIsWindquest As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim GrilleAppQAns As String
        Dim bIsScreenCoatedInManawa As Boolean
        Dim bIsLatitude As Boolean
        Dim UnitTypeAns As String
        Dim ReplacementItemAns As String
        Dim GlassThicknessAns As String
        Dim HingingAns As String
        Dim UnitProductionLine As String
        Dim ProductionLine As String
        Dim bIsOversizedUnit As Boolean
        ' Loop indexes: iWindow walks the units, iBom each unit's top-level BOMs, iMull and iShape
        ' the wrapping BOMs and windows in the two scans, and i the wrapping BOMs in the final
        ' pass.
        Dim iWindow As Integer
        Dim iBom As Integer
        Dim iMull As Integer
        Dim iShape As Integer
        Dim i As Integer
        ' mbWindow is the current unit BOM and rWindow its Routing list. HoursWindow holds every
        ' labor value in the unit pass and is reset at each BOM and after each subunit's lite
        ' labor.
        Dim mbWindow As MultilevelBom
        Dim rWindow As ArrayList
        Dim HoursWindow As Single
        Dim bHasGlassType As Boolean
        Dim sLineWindowLabor As MultilevelBomInstruction
        Dim mpWindowLabor As MultilevelBomPart
        Dim bNeedsCoating As Boolean
        Dim bIsDrillPrep As Boolean
        Dim StrRoutingDest As String
        Dim m As MultilevelBom
        Dim m2 As MultilevelBom
        Dim m3 As MultilevelBom
        Dim r2 As ArrayList
        Dim RouteDest As String
        Dim w1 As Window
        Dim GlassTypeAns As String
        Dim m4 As MultilevelBom
        Dim r4 As ArrayList
        Dim SubAssemblyName As String
        Dim sLineSubLabor As MultilevelBomInstruction
        Dim instrSub As MultilevelBomInstruction
        Dim m6 As MultilevelBom
        Dim r8 As ArrayList
        Dim m8 As MultilevelBom
        Dim r10 As ArrayList
        Dim m10 As MultilevelBom
        Dim r12 As ArrayList
        Dim m11 As MultilevelBom
        Dim r13 As ArrayList
        Dim m13 As MultilevelBom
        Dim r15 As ArrayList
        Dim w2 As Window
        ' Per-subunit lite counts are summed to price grille labor. Each one is zeroed for every
        ' subunit, so a missing glass entry or question contributes nothing.
        Dim sngALites As Single
        Dim sngBLites As Single
        Dim sngCLites As Single
        Dim sngOtherLites1 As Single
        Dim sngDiamondPolygonLites As Single
        Dim sngDiamondRadiusLites As Single
        Dim sngDLites As Single
        Dim sngELites As Single
        Dim sngFLites As Single
        Dim sngOtherLites2 As Single
        Dim sngOtherLites3 As Single
        Dim sngTotalLites As Single
        Dim qALites As Question
        Dim qBLites As Question
        Dim qCLites As Question
        Dim qDiamondPolygonLites As Question
        Dim qDiamondRadiusLites As Question
        Dim qDLites As Question
        Dim qELites As Question
        Dim qFLites As Question
        Dim sLinePDL As MultilevelBomInstruction
        Dim mpPDL As MultilevelBomPart
        Dim ExpensedPart As MultilevelBomPart
        ' mb, r and Hours serve the wrapping pass the way mbWindow, rWindow and HoursWindow serve
        ' the unit pass.
        Dim mb As MultilevelBom
        Dim r As ArrayList
        Dim Hours As Single
        Dim sLine As MultilevelBomInstruction
        Dim mp As MultilevelBomPart
        Dim NeedsExteriorCoating As Boolean
        Dim bIsFieldMull As Boolean
        Dim bIsGeometricWrapping As Boolean
        Dim bIsRadiusWrapping As Boolean
        ' True when the wrapping has a "Mull Components" BOM whose typed mulls are all field
        ' mulls. It suppresses the accessories routes in the non-special branch of the wrapping
        ' pass.
        Dim bOnlyFieldmullsForParentWrapping As Boolean
        ' True when any window's shape is not WindowTypes.Normal. It switches exterior casing to
        ' part-by-part routing and sends non-field mulls to specials.
        Dim bAtLeastOneSpecialUnit As Boolean
        Dim m17 As MultilevelBom
        Dim MullType As String
        Dim p As MultilevelBomPart
        Dim m18 As MultilevelBom
        Dim r18 As ArrayList
        Dim MullWidth As String

        'Assign routing codes to the assemblies of each unit
        For iWindow = 0 To Common.Windows.Count - 1
            ' Per-unit inputs: product names, CC_ flags and question answers are re-read for every
            ' window, so none of these values carries over from one unit to the next.
            UnitProductTreeName = CustomString("ReturnProductTreeName", Nothing, Common.Windows(iWindow))
            UnitProductName = CustomString("ReturnWindowProductName", Nothing, Common.Windows(iWindow))
            bIsExternalVendorUnit = CC_IsExternalVendorUnit(Common.Windows(iWindow))
            bIsVinylDirectSet = CC_IsVinylDirectSet(Common.Windows(iWindow))
            bIsSingleHung = CC_IsSingleHung(Common.Windows(iWindow))
            bIsSingleSlider = CC_IsSingleSlider(Common.Windows(iWindow))
            bIsPictureSlider = CC_IsPictureSlider(Common.Windows(iWindow))
            bIsRadiusHead = CC_IsRadiusHead(Common.Windows(iWindow))
            bIsGeometric = CC_IsGeometric(Common.Windows(iWindow))
            bIsBarnSash = CC_IsBarnSash(Common.Windows(iWindow))
            bIsImpact = CC_IsImpact(Common.Windows(iWindow))
            bIsDirectSet = CC_IsDirectSet(Common.Windows(iWindow))
            bIsWindquest = CC_IsWindquest(Common.Windows(iWindow))
            bIsExteriorDoor = CC_IsExteriorDoor(Common.Windows(iWindow))
            bIsSlidingDoor = CC_IsSlidingDoor(Common.Windows(iWindow))
            GrilleAppQAns = CommonConstants.GetGrilleAppBackEndValue(Common.Windows(iWindow).Grilleapp)
            bIsScreenCoatedInManawa = CC_IsScreenCoatedInManawa(Common.Windows(iWindow))
            ' The unit type decides whether the unit is routed as a complete unit, a component
            ' part kit, glass only or screen only. The two overrides below may replace it.
            UnitTypeAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(iWindow), "Unit", "Unit Type", True, "")
            ReplacementItemAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(iWindow), "Unit", "Replacement Item", True, "")
            GlassThicknessAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(iWindow), "Glass", "Glass Thickness", True, "")
            HingingAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(iWindow), "Unit", "Hinging", True, "")
            bIsLatitude = CC_IsLatitude(Common.Windows(iWindow))
            ' The production line answer selects the Select Case branch for both the final
            ' assembly route and the sub-assembly routes. A line that matches no case leaves the
            ' unit without a line route.
            UnitProductionLine = GetProductionLine_Units_Vinyl(Common.Windows(iWindow))
            ' Oversized units join radius-head and geometric units in the "Specials"
            ' production-line branch for subassemblies.
            bIsOversizedUnit = CheckIfOversizedVinylUnit(Common.Windows(iWindow))

            ' Replacement answers of glass only or screen only replace the unit type. The
            ' stand-alone glass test runs afterwards, so it wins when both apply: a "Screen Only"
            ' replacement on a stand-alone glass component ends as "Glass Only".
            If ReplacementItemAns = "Glass Only" Or ReplacementItemAns = "Screen Only" Then
                UnitTypeAns = ReplacementItemAns
            End If
            If CC_IsStandAloneComponentPartsGlass(Common.Windows(iWindow)) Then
                UnitTypeAns = "Glass Only"
            End If

            ' Each top-level BOM of the unit is routed separately, and every route, labor entry
            ' and expensed part below is added to this BOM or its children.
            For iBom = 0 To Common.Windows(iWindow).MultiLevelBOM.Count - 1
                mbWindow = Common.Windows(iWindow).MultiLevelBOM(iBom)
                rWindow = mbWindow.Routing
                ' Reset for each BOM so labor computed for a previous BOM is never reused.
                HoursWindow = 0.0

                If bIsVinyl Then
                    ' Every vinyl unit BOM gets this releasing view instruction before any
                    ' routing. The wrapping pass adds a different releasing view, and only for
                    ' wall displays.
                    AddNewAssemblyInstruction(mbWindow, "Releasing View", "2001M - Manawa Master")

                    'Choose the final assembly line for the unit
                    If Common.Windows(iWindow).Shape = WindowTypes.Normal And Not bIsExternalVendorUnit And (UnitTypeAns = "Complete Unit" Or bIsBarnSash) Then
                        ' A final assembly line applies only to normal-shaped units that are not
                        ' external vendor units and are either complete units or barn sash. The
                        ' casement, hung and patio lines each add their route plus a labor part
                        ' and Labor instruction, with hours from AddLaborAssemblyInstructions. The
                        ' Teutonic/Forgent case adds only a door or window route and no labor. Any
                        ' other production line adds nothing here.
                        Select Case UnitProductionLine
                            Case "Casement Line"
                                BOM_AddRouteCodes(rWindow, "Manawa Csmt Final Asmy", 14, 0, 0)
                                HoursWindow = AddLaborAssemblyInstructions(Common, mbWindow)
                                mpWindowLabor = New MultilevelBomPart("Manawa Labor+Overhead", HoursWindow)
                                mbWindow.Parts.Add(mpWindowLabor)
                                sLineWindowLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                mbWindow.Instructions.Add(sLineWindowLabor)
                            Case "Hung Line"
                                BOM_AddRouteCodes(rWindow, "Manawa Hung Final Asmy", 16, 0, 0)
                                HoursWindow = AddLaborAssemblyInstructions(Common, mbWindow)
                                mpWindowLabor = New MultilevelBomPart("Manawa Labor+Overhead", HoursWindow)
                                mbWindow.Parts.Add(mpWindowLabor)
                                sLineWindowLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                mbWindow.Instructions.Add(sLineWindowLabor)
                            Case "Patio Line"
                                BOM_AddRouteCodes(rWindow, "Manawa Patio Final Asmy", 46, 0, 0)
                                HoursWindow = AddLaborAssemblyInstructions(Common, mbWindow)
                                mpWindowLabor = New MultilevelBomPart("Manawa Labor+Overhead", HoursWindow)
                                mbWindow.Parts.Add(mpWindowLabor)
                                sLineWindowLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                mbWindow.Instructions.Add(sLineWindowLabor)
                            Case "Teutonic Series", "Forgent Series"
                                If strSeriesType = "Forgent Series" Or strSeriesType = "Teutonic Series" Then
                                    ' A unit counts as a door when the first-window sliding door
                                    ' flag is set or its own series is Teutonic Series. Every
                                    ' other unit in these two series takes the windows route.
                                    If IsSlidingDoor Or Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                        BOM_AddRouteCodes(rWindow, "Manawa Doors", 1000180, 0, 0)
                                    Else
                                        BOM_AddRouteCodes(rWindow, "Manawa Windows", 1000177, 0, 0)
                                    End If
                                End If
                        End Select
                    ElseIf UnitTypeAns <> "Complete Unit" Then
                        ' Reached when the final-assembly condition fails and the unit type is not
                        ' "Complete Unit", which includes special shapes and external vendor units
                        ' of those types. Teutonic/Forgent units use the same door/window split.
                        ' All other series go to the loose sub-assemblies route.
                        If strSeriesType = "Forgent Series" Or strSeriesType = "Teutonic Series" Then
                            If IsSlidingDoor Or Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                BOM_AddRouteCodes(rWindow, "Manawa Doors", 1000180, 0, 0)
                            Else
                                BOM_AddRouteCodes(rWindow, "Manawa Windows", 1000177, 0, 0)
                            End If
                        Else
                            BOM_AddRouteCodes(rWindow, "Manawa Loose Sub Assemblies", 68, 0, 0)
                        End If
                    End If

                    'Radius head units
                    If bIsRadiusHead And Not bIsExternalVendorUnit Then
                        ' Radius-head units that are not external vendor units get the specials
                        ' final assembly route unless their series is Teutonic or Forgent. They
                        ' always get a fixed labor charge: 3.09 hours for single hung, 2.5
                        ' otherwise.
                        If Common.Windows(iWindow).SeriesName <> "Teutonic Series" AndAlso Common.Windows(iWindow).SeriesName <> "Forgent Series" Then
                            BOM_AddRouteCodes(rWindow, "Manawa Specials Final Asmy", 73, 0, 0)
                        End If
                        If bIsSingleHung Then
                            HoursWindow = 3.09
                        Else
                            HoursWindow = 2.5
                        End If
                        mpWindowLabor = New MultilevelBomPart("Manawa Labor+Overhead", HoursWindow)
                        mbWindow.Parts.Add(mpWindowLabor)
                        sLineWindowLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                        mbWindow.Instructions.Add(sLineWindowLabor)
                        ' Hung product trees that are not transoms or studios, outside the Forgent
                        ' series, also get the hung final assembly route. A unit that is both
                        ' radius head and geometric runs both blocks and receives two labor parts,
                        ' 2.5 or 3.09 hours plus 1.5 hours.
                        If Common.Windows(iWindow).SeriesName <> "Forgent Series" AndAlso UnitProductTreeName.Contains("Hung") And Not UnitProductTreeName.Contains("Transom") And Not UnitProductTreeName.Contains("Studio") Then
                            BOM_AddRouteCodes(rWindow, "Manawa Hung Final Asmy", 16, 0, 0)
                        End If
                    End If

                    'Geometric units
                    If bIsGeometric And Not bIsExternalVendorUnit Then
                        ' Geometric units follow the same pattern as radius heads, with a fixed
                        ' 1.5 hours of labor.
                        If Common.Windows(iWindow).SeriesName <> "Teutonic Series" AndAlso Common.Windows(iWindow).SeriesName <> "Forgent Series" Then
                            BOM_AddRouteCodes(rWindow, "Manawa Specials Final Asmy", 73, 0, 0)
                        End If
                        HoursWindow = 1.5
                        mpWindowLabor = New MultilevelBomPart("Manawa Labor+Overhead", HoursWindow)
                        mbWindow.Parts.Add(mpWindowLabor)
                        sLineWindowLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                        mbWindow.Instructions.Add(sLineWindowLabor)
                        If Common.Windows(iWindow).SeriesName <> "Forgent Series" AndAlso UnitProductTreeName.Contains("Hung") And Not UnitProductTreeName.Contains("Transom") And Not UnitProductTreeName.Contains("Studio") Then
                            BOM_AddRouteCodes(rWindow, "Manawa Hung Final Asmy", 16, 0, 0)
                        End If
                    End If

                    'External vendor units
                    If bIsExternalVendorUnit And Not (IsSlidingDoor Or IsSlidingDoorTransomCombination Or Common.Windows(iWindow).SeriesName = "Teutonic Series") Then
                        ' External vendor units that are not sliding doors, sliding door transoms
                        ' or Teutonic Series map the destination from
                        ' GetSpecialOrderUnitRoutingDestination to a route. The Teutonic assembly
                        ' destination adds the windows route only if the BOM lacks it. Any
                        ' unmatched destination becomes the special order unit route.
                        StrRoutingDest = GetSpecialOrderUnitRoutingDestination(Common, Common.Windows(iWindow), mbWindow, UnitProductTreeName)
                        Select Case StrRoutingDest
                            Case "Manawa Csmt Final Asmy"
                                BOM_AddRouteCodes(rWindow, "Manawa Csmt Final Asmy", 14, 0, 0)
                            Case "Manawa Hung Final Asmy"
                                BOM_AddRouteCodes(rWindow, "Manawa Hung Final Asmy", 16, 0, 0)
                            Case "Manawa Patio Final Asmy"
                                BOM_AddRouteCodes(rWindow, "Manawa Patio Final Asmy", 46, 0, 0)
                            Case "Manawa Teutonic Assembly"
                                If Not BOM_CheckRouteCodeExist(mbWindow, "Manawa Windows") Then
                                    BOM_AddRouteCodes(rWindow, "Manawa Windows", 1000177, 0, 0)
                                End If
                            Case Else
                                BOM_AddRouteCodes(rWindow, "Manawa Special Order Unit", 70, 0, 0)
                        End Select
                        ' Exterior swinging doors add the patio sub-assembly route on top of the
                        ' destination route.
                        If UnitProductTreeName = "Exterior Swinging Door" Then
                            BOM_AddRouteCodes(rWindow, "Manawa Patio Sub Asmy", 45, 0, 0)
                        End If
                        ' Outside Teutonic/Forgent, every external vendor unit except glass only
                        ' also gets the specials route. The paint shop is added when
                        ' CheckIfAssemblyNeedsExteriorCoating accepts the unit BOM.
                        If Not (Common.Windows(iWindow).SeriesName = "Teutonic Series") And Not (Common.Windows(iWindow).SeriesName = "Forgent Series") AndAlso UnitTypeAns <> "Glass Only" Then
                            BOM_AddRouteCodes(rWindow, "Manawa Specials", 67, 0, 0)
                        End If
                        bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, mbWindow)
                        If bNeedsCoating Then
                            BOM_AddRouteCodes(rWindow, "Manawa Paint Shop", 8, 0, 0)
                        End If
                        ' Drill prep is recomputed for each unit, but always from the same
                        ' wrapping-level installation prep answer.
                        bIsDrillPrep = False
                        If InstallationPrepAns.Contains("Drill") Then
                            bIsDrillPrep = True
                        End If
                        ' For Forgent direct-set radius heads with drill prep, the loop walks
                        ' exactly three levels below the unit BOM. Every assembly there whose name
                        ' contains "Interior Stop" goes to the cut parts route; assemblies at
                        ' other depths are not examined.
                        If UnitProductTreeName.Contains("Direct Set") And bIsRadiusHead And bIsDrillPrep And strSeriesType = "Forgent Series" Then
                            For Each m In mbWindow
                                For Each m2 In m
                                    For Each m3 In m2
                                        r2 = m3.Routing
                                        If m3.Name.Contains("Interior Stop") Then
                                            BOM_AddRouteCodes(r2, "Manawa Cut Parts", 164, 0, 0)
                                        End If
                                    Next
                                Next
                            Next
                        End If
                    ElseIf bIsExternalVendorUnit AndAlso (IsSlidingDoor Or IsSlidingDoorTransomCombination Or Common.Windows(iWindow).SeriesName = "Teutonic Series") Then
                        ' External vendor sliding doors, sliding door transoms and Teutonic Series
                        ' units get only the doors route. It is added only when the destination is
                        ' the Teutonic assembly and the route is not already present.
                        RouteDest = GetSpecialOrderUnitRoutingDestination(Common, Common.Windows(iWindow), mbWindow, UnitProductTreeName)
                        If RouteDest = "Manawa Teutonic Assembly" AndAlso Not BOM_CheckRouteCodeExist(mbWindow, "Manawa Doors") Then
                            BOM_AddRouteCodes(rWindow, "Manawa Doors", 1000180, 0, 0)
                        End If
                    End If

                    bHasGlassType = True
                    For Each w1 In Common.Windows(iWindow).SubUnits
                        If w1.SubUnitName.Contains("Glass") Then
                            GlassTypeAns = CommonConstants.GetQuestionCurrentBackEndValue(w1, "Glass", "Glass Type", True, "")
                            If CC_IsFenTechUnit(Common.Windows(iWindow)) Then
                                bHasGlassType = False
                            ElseIf GlassTypeAns = "" Then
                                bHasGlassType = False
                            End If
                        End If
                    Next

                    'Display units
                    If CasingJambsTrim_DisplayUnit = "Tabletop Display" Or CasingJambsTrim_DisplayUnit = "Wall Display" Then
                        ' Display units add the displays route to the unit BOM.
                        ' Add_1232K_DisplayShippingLabel is called with the whole Common once per
                        ' unit BOM, so several unit BOMs mean several calls.
                        BOM_AddRouteCodes(rWindow, "Bradedor Displays", 146, 0, 0)
                        Add_1232K_DisplayShippingLabel(Common)
                    End If

                    'Sub-assemblies of the unit
                    For Each m4 In Common.Windows(iWindow).MultiLevelBOM(iBom)
                        ' Every first-level subassembly of the unit BOM is reset to quantity 1 and
                        ' drawing reference 0 before routing, whichever branch it takes later.
                        r4 = m4.Routing
                        m4.Value = 1
                        m4.DrawingReferenceID = 0
                        SubAssemblyName = m4.Name

                        ' And binds tighter than Or, so the "Component Part Kit" and "Glass Only"
                        ' exclusions apply only to the "PDL Bars" test. A Frame, Sash or Panel
                        ' subassembly enters this block for any unit type. A PDL Bars subassembly
                        ' enters only when the unit is neither a kit nor glass only.
                        If SubAssemblyName = "Frame" Or (SubAssemblyName.Contains("Sash") Or SubAssemblyName.Contains("Panel")) Or SubAssemblyName.Contains("PDL Bars") And Not (UnitTypeAns = "Component Part Kit") And Not (UnitTypeAns = "Glass Only") Then
                            ' Sub-assembly routes follow the same production line as the final
                            ' assembly. Casement, patio and hung each add their route and a Labor
                            ' instruction from AddLaborSubAssemblyInstructions, with no labor
                            ' part. They add the paint shop when exterior coating is needed or
                            ' interior finish is "Yes".
                            Select Case UnitProductionLine
                                Case "Casement Line"
                                    BOM_AddRouteCodes(r4, "Manawa Csmt Sub Asmy", 28, 0, 0)
                                    HoursWindow = AddLaborSubAssemblyInstructions(Common, m4)
                                    sLineSubLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                    m4.Instructions.Add(sLineSubLabor)
                                    bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, m4)
                                    If bNeedsCoating Or InteriorFinishAns = "Yes" Then
                                        BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                                    End If
                                    ' Casement subassemblies of bay or bow orders, as judged from
                                    ' the first window, also go to specials.
                                    If bIsCasementBay Or bIsCasementBow Or bIsDoubleHungBay Then
                                        BOM_AddRouteCodes(r4, "Manawa Specials", 67, 0, 0)
                                    End If
                                    ' The scan runs after the labor instruction is added, so it
                                    ' covers every instruction on the subassembly. Each
                                    ' instruction whose value equals "Performance Divided Lites"
                                    ' calls BOM_AddRouteCodes again.
                                    For Each instrSub In m4.Instructions
                                        If instrSub.Value = "Performance Divided Lites" Then
                                            BOM_AddRouteCodes(r4, "Manawa Specials - PDL", 42, 0, 0)
                                        End If
                                    Next
                                Case "Patio Line"
                                    BOM_AddRouteCodes(r4, "Manawa Patio Sub Asmy", 45, 0, 0)
                                    HoursWindow = AddLaborSubAssemblyInstructions(Common, m4)
                                    sLineSubLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                    m4.Instructions.Add(sLineSubLabor)
                                    bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, m4)
                                    If bNeedsCoating Or InteriorFinishAns = "Yes" Then
                                        BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                                    End If
                                    For Each instrSub In m4.Instructions
                                        If instrSub.Value = "Performance Divided Lites" Then
                                            BOM_AddRouteCodes(r4, "Manawa Specials - PDL", 42, 0, 0)
                                        End If
                                    Next
                                Case "Hung Line"
                                    BOM_AddRouteCodes(r4, "Manawa Hung Sub Asmy", 29, 0, 0)
                                    HoursWindow = AddLaborSubAssemblyInstructions(Common, m4)
                                    sLineSubLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                    m4.Instructions.Add(sLineSubLabor)
                                    bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, m4)
                                    If bNeedsCoating Or InteriorFinishAns = "Yes" Then
                                        BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                                    End If
                                    ' And binds tighter than Or, so the test is bIsDoubleHungBay,
                                    ' or a single hung radius head whose subassembly is not the
                                    ' bottom sash. Those subassemblies go to specials, and the
                                    ' unit BOM itself also gets the hung sub-assembly route.
                                    ' Otherwise, a unit wider or taller than 96 that is not a
                                    ' sliding door product goes to specials.
                                    If bIsDoubleHungBay Or UnitProductTreeName = "Single Hung" And bIsRadiusHead And Not (SubAssemblyName = "Sash - Bottom") Then
                                        BOM_AddRouteCodes(r4, "Manawa Specials", 67, 0, 0)
                                        BOM_AddRouteCodes(rWindow, "Manawa Hung Sub Asmy", 29, 0, 0)
                                    ElseIf (Common.Windows(iWindow).Width > 96 Or Common.Windows(iWindow).Height > 96) And Not UnitProductName.EndsWith("SlidingDoor") Then
                                        BOM_AddRouteCodes(r4, "Manawa Specials", 67, 0, 0)
                                    End If
                                    For Each instrSub In m4.Instructions
                                        If instrSub.Value = "Performance Divided Lites" Then
                                            BOM_AddRouteCodes(r4, "Manawa Specials - PDL", 42, 0, 0)
                                        End If
                                    Next
                                ' Teutonic/Forgent subassemblies are routed by name. Frames,
                                ' sashes and panels go to door assembly for sliding doors and for
                                ' any Teutonic Series unit, and otherwise to the frame or sash
                                ' master route. PDL bars go to cut parts. Their children are then
                                ' routed by name below.
                                Case "Teutonic Series", "Forgent Series"
                                    If m4.Name = "Frame" Then
                                        If IsSlidingDoor Or (Common.Windows(iWindow).SeriesName = "Teutonic Series" AndAlso (bIsSlidingDoor Or bIsExteriorDoor)) Then
                                            BOM_AddRouteCodes(r4, "Manawa Door Assembly", 218, 0, 0)
                                        ElseIf Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                            BOM_AddRouteCodes(r4, "Manawa Door Assembly", 218, 0, 0)
                                        Else
                                            BOM_AddRouteCodes(r4, "Manawa Frame Master", 162, 0, 0)
                                        End If
                                    ElseIf m4.Name.Contains("Sash") Or m4.Name.Contains("Panel") Then
                                        If IsSlidingDoor Or (Common.Windows(iWindow).SeriesName = "Teutonic Series" AndAlso (bIsSlidingDoor Or bIsExteriorDoor)) Then
                                            BOM_AddRouteCodes(r4, "Manawa Door Assembly", 218, 0, 0)
                                        ElseIf Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                            BOM_AddRouteCodes(r4, "Manawa Door Assembly", 218, 0, 0)
                                        Else
                                            BOM_AddRouteCodes(r4, "Manawa Sash Master", 163, 0, 0)
                                        End If
                                    ElseIf m4.Name.Contains("PDL Bars") Then
                                        BOM_AddRouteCodes(r4, "Manawa Cut Parts", 164, 0, 0)
                                    End If

                                    ' Each child is matched by its exact name. Glazing bead and
                                    ' similar pieces go to cut parts, except a glazing bead in a
                                    ' component kit or any piece of a glass-only unit. Hardware
                                    ' follows the same door test as its parent. Cut-part groups
                                    ' send both the group and each of its children to cut parts.
                                    For Each m6 In m4
                                        r8 = m6.Routing
                                        Select Case m6.Name
                                            Case "Glazing Bead", "Screen Receiver", "Rebar", "Astragal", "Kick Panel Insert"
                                                If Not ((UnitTypeAns = "Component Part Kit" AndAlso m6.Name = "Glazing Bead") Or UnitTypeAns = "Glass Only") Then
                                                    BOM_AddRouteCodes(r8, "Manawa Cut Parts", 164, 0, 0)
                                                End If
                                            Case "Frame Hardware"
                                                If IsSlidingDoor Or (Common.Windows(iWindow).SeriesName = "Teutonic Series" AndAlso (bIsSlidingDoor Or bIsExteriorDoor)) Then
                                                    BOM_AddRouteCodes(r8, "Manawa Door Assembly", 218, 0, 0)
                                                ElseIf Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                                    BOM_AddRouteCodes(r8, "Manawa Door Assembly", 218, 0, 0)
                                                Else
                                                    BOM_AddRouteCodes(r8, "Manawa Frame Assembly", 198, 0, 0)
                                                End If
                                            Case "Sash Hardware", "Panel Hardware"
                                                If IsSlidingDoor Or (Common.Windows(iWindow).SeriesName = "Teutonic Series" AndAlso (bIsSlidingDoor Or bIsExteriorDoor)) Then
                                                    BOM_AddRouteCodes(r8, "Manawa Door Assembly", 218, 0, 0)
                                                ElseIf Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                                    BOM_AddRouteCodes(r8, "Manawa Door Assembly", 218, 0, 0)
                                                Else
                                                    BOM_AddRouteCodes(r8, "Manawa Sash Assembly", 199, 0, 0)
                                                End If
                                            Case "Frame Cut Parts", "Sash Cut Parts", "Panel Cut Parts", "Finishing Strip", "Fixed Sash Clip Frame"
                                                BOM_AddRouteCodes(r8, "Manawa Cut Parts", 164, 0, 0)
                                                For Each m8 In m6
                                                    r10 = m8.Routing
                                                    BOM_AddRouteCodes(r10, "Manawa Cut Parts", 164, 0, 0)
                                                Next
                                            ' The case labels have two spaces before V1 and V2 and
                                            ' match only names spelled that way. A mull post child
                                            ' goes to door assembly only when it has parts, while
                                            ' each of its own children goes there regardless.
                                            Case "Mull Post  V1"
                                                If m6.Parts.Count > 0 Then
                                                    BOM_AddRouteCodes(r8, "Manawa Door Assembly", 218, 0, 0)
                                                End If
                                                For Each m10 In m6
                                                    r12 = m10.Routing
                                                    BOM_AddRouteCodes(r12, "Manawa Door Assembly", 218, 0, 0)
                                                Next
                                            Case "Mull Post  V2"
                                                If m6.Parts.Count > 0 Then
                                                    BOM_AddRouteCodes(r8, "Manawa Door Assembly", 218, 0, 0)
                                                End If
                                                For Each m11 In m6
                                                    r13 = m11.Routing
                                                    BOM_AddRouteCodes(r13, "Manawa Door Assembly", 218, 0, 0)
                                                Next
                                        End Select
                                        ' This test reads the wrapping-level Common.Series, not
                                        ' the unit's series, and runs for every child after the
                                        ' Select Case. A Teutonic mull post can therefore collect
                                        ' both the door assembly and cut parts routes.
                                        If Common.Series.Contains("Teutonic") And (m6.Name.Contains("Mull Post") Or m6.Name.Contains("Mull Reinforcement")) Then
                                            BOM_AddRouteCodes(r8, "Manawa Cut Parts", 164, 0, 0)
                                        End If
                                    Next

                                    ' Labor and paint for Teutonic/Forgent subassemblies are added
                                    ' after the children are routed. As on the other lines, only a
                                    ' Labor instruction is added, not a labor part.
                                    HoursWindow = AddLaborSubAssemblyInstructions(Common, m4)
                                    sLineSubLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                    m4.Instructions.Add(sLineSubLabor)
                                    bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, m4)
                                    If bNeedsCoating Or InteriorFinishAns = "Yes" Then
                                        BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                                    End If
                                ' The "Specials" line routes only radius-head, geometric or
                                ' oversized units that are not external vendor units; other units
                                ' on this line get no line route. The specials route itself is
                                ' skipped for Teutonic/Forgent, but labor, the hung route for
                                ' non-transom, non-studio hung trees and paint still apply.
                                Case "Specials"
                                    If (bIsRadiusHead Or bIsGeometric Or bIsOversizedUnit) And Not bIsExternalVendorUnit Then
                                        If Not (strSeriesType = "Teutonic Series") And Not (strSeriesType = "Forgent Series") Then
                                            BOM_AddRouteCodes(r4, "Manawa Specials", 67, 0, 0)
                                        End If
                                        HoursWindow = AddLaborSubAssemblyInstructions(Common, m4)
                                        sLineSubLabor = New MultilevelBomInstruction("Labor", HoursWindow)
                                        m4.Instructions.Add(sLineSubLabor)
                                        If UnitProductTreeName.Contains("Hung") And Not UnitProductTreeName.Contains("Transom") And Not UnitProductTreeName.Contains("Studio") Then
                                            BOM_AddRouteCodes(r4, "Manawa Hung Sub Asmy", 29, 0, 0)
                                        End If
                                        bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, m4)
                                        If bNeedsCoating Or InteriorFinishAns = "Yes" Then
                                            BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                                        End If
                                        ' For Teutonic Series units, the listed cut pieces go to
                                        ' cut parts. Here "Mull Post" is matched with a single
                                        ' space, and no kit or glass-only exception applies.
                                        If Common.Windows(iWindow).SeriesName = "Teutonic Series" Then
                                            For Each m13 In m4
                                                r15 = m13.Routing
                                                Select Case m13.Name
                                                    Case "Glazing Bead", "Screen Receiver", "Rebar", "Mull Post", "Astragal", "Kick Panel Insert"
                                                        BOM_AddRouteCodes(r15, "Manawa Cut Parts", 164, 0, 0)
                                                End Select
                                            Next
                                        End If
                                    End If
                            End Select

                            ' Applied whatever line branch ran: triple-glazed Latitude Series
                            ' casement or awning sashes go to specials unless the hinging answer
                            ' is exactly "S".
                            If SubAssemblyName.Contains("Sash") Then
                                If strSeriesType = "Latitude Series" And (UnitProductName = "Casement" Or UnitProductName = "Awnings") AndAlso GlassThicknessAns = "Triple Glazed" And Not (HingingAns = "S") Then
                                    BOM_AddRouteCodes(r4, "Manawa Specials", 67, 0, 0)
                                End If
                            End If
                        ElseIf UnitTypeAns = "Component Part Kit" AndAlso strSeriesType = "Forgent Series" Then
                            ' Reached only when the large condition above is false. It covers
                            ' Forgent component kit subassemblies that are not Frame, Sash or
                            ' Panel, including PDL bars: names containing "PDL" go to cut parts
                            ' and glazing bead to the second loose route.
                            If m4.Name.Contains("PDL") Then
                                BOM_AddRouteCodes(r4, "Manawa Cut Parts", 164, 0, 0)
                            ElseIf m4.Name.Contains("Glazing Bead") Then
                                BOM_AddRouteCodes(r4, "Manawa Loose 2", 182, 0, 0)
                            End If
                        End If

                        'Screens
                        If SubAssemblyName.Contains("Screen") Then
                            ' And binds tighter than Or, so Latitude exterior doors and Windquest
                            ' sliding doors use the in-house screen route with a matching schedule
                            ' calendar instruction. Every other screen goes to purchasing. Screens
                            ' coated in-house also get the paint shop, and screen-only
                            ' Teutonic/Forgent units add the second loose route.
                            If Not (bIsLatitude And bIsExteriorDoor Or bIsWindquest And bIsSlidingDoor) Then
                                BOM_AddRouteCodes(r4, "Bradedor Purchasing", 107, 0, 0)
                                AddNewAssemblyInstruction(m4, "Schedule Calendar", "Bradedor Purchasing")
                            Else
                                BOM_AddRouteCodes(r4, "Manawa Screen", 37, 0, 0)
                                AddNewAssemblyInstruction(m4, "Schedule Calendar", "Manawa Screen")
                            End If
                            If bIsScreenCoatedInManawa Then
                                BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                            End If
                            If UnitTypeAns = "Screen Only" Then
                                If strSeriesType = "Teutonic Series" Or strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r4, "Manawa Loose 2", 182, 0, 0)
                                End If
                            End If
                        End If

                        'Glass
                        If SubAssemblyName.Contains("Glass") Then
                            ' Glass subassemblies go to the first glass route outside
                            ' Teutonic/Forgent and to the second glass route inside them. The
                            ' schedule calendar instruction names the first glass route in both
                            ' cases.
                            If Not (strSeriesType = "Teutonic Series") And Not (strSeriesType = "Forgent Series") Then
                                BOM_AddRouteCodes(r4, "Manawa Glass", 43, 0, 0)
                            Else
                                BOM_AddRouteCodes(r4, "Manawa Glass 2", 183, 0, 0)
                            End If
                            AddNewAssemblyInstruction(m4, "Schedule Calendar", "Manawa Glass")
                        End If

                        'Grille bars
                        If SubAssemblyName.Contains("Grille Bars") Then
                            ' Grille bars always take the PDL specials route. Because And binds
                            ' tighter than Or, paint applies to two groups only: an exterior
                            ' grille ("Ext" in the name) that needs coating, or an interior one
                            ' ("Int") when interior finish is "Yes".
                            BOM_AddRouteCodes(r4, "Manawa Specials - PDL", 42, 0, 0)
                            bNeedsCoating = CheckIfAssemblyNeedsExteriorCoating(Common, m4)
                            If bNeedsCoating And SubAssemblyName.Contains("Ext") Or InteriorFinishAns = "Yes" And Not (InteriorFinishAns = "") And SubAssemblyName.Contains("Int") Then
                                BOM_AddRouteCodes(r4, "Manawa Paint Shop", 8, 0, 0)
                            End If
                            ' Grille labor is charged per subunit, from the lite counts on that
                            ' subunit's first glass entry; a subunit without one counts zero.
                            ' Missing questions and negative values are ignored, and a total of
                            ' one lite adds nothing. For example, 4 A lites and 2 B lites total 6,
                            ' giving 0.16 × 6 = 0.96 hours.
                            For Each w2 In Common.Windows(iWindow).SubUnits
                                sngTotalLites = 0
                                sngOtherLites3 = 0
                                sngALites = 0
                                sngBLites = 0
                                sngCLites = 0
                                sngDLites = 0
                                sngELites = 0
                                sngFLites = 0
                                sngOtherLites1 = 0
                                sngDiamondRadiusLites = 0
                                sngOtherLites2 = 0
                                sngDiamondPolygonLites = 0
                                If w2.glass(0) IsNot Nothing Then
                                    qALites = w2.glass(0).Questions("Number of A Lites")
                                    qBLites = w2.glass(0).Questions("Number of B Lites")
                                    qCLites = w2.glass(0).Questions("Number of C Lites")
                                    qDLites = w2.glass(0).Questions("Number of D Lites")
                                    qELites = w2.glass(0).Questions("Number of E Lites")
                                    qFLites = w2.glass(0).Questions("Number of F Lites")
                                    qDiamondPolygonLites = w2.glass(0).Questions("Number of Diamond Polygon Lites")
                                    qDiamondRadiusLites = w2.glass(0).Questions("Number of Diamond Radius Lites")
                                    If qALites IsNot Nothing AndAlso qALites.CurrentFloatValue >= 0 Then
                                        sngALites = qALites.CurrentFloatValue
                                    End If
                                    If qBLites IsNot Nothing AndAlso qBLites.CurrentFloatValue >= 0 Then
                                        sngBLites = qBLites.CurrentFloatValue
                                    End If
                                    If qCLites IsNot Nothing AndAlso qCLites.CurrentFloatValue >= 0 Then
                                        sngCLites = qCLites.CurrentFloatValue
                                    End If
                                    If qDLites IsNot Nothing AndAlso qDLites.CurrentFloatValue >= 0 Then
                                        sngDLites = qDLites.CurrentFloatValue
                                    End If
                                    If qELites IsNot Nothing AndAlso qELites.CurrentFloatValue >= 0 Then
                                        sngELites = qELites.CurrentFloatValue
                                    End If
                                    If qFLites IsNot Nothing AndAlso qFLites.CurrentFloatValue >= 0 Then
                                        sngFLites = qFLites.CurrentFloatValue
                                    End If
                                    If qDiamondPolygonLites IsNot Nothing AndAlso qDiamondPolygonLites.CurrentFloatValue >= 0 Then
                                        sngDiamondPolygonLites = qDiamondPolygonLites.CurrentFloatValue
                                    End If
                                    If qDiamondRadiusLites IsNot Nothing AndAlso qDiamondRadiusLites.CurrentFloatValue >= 0 Then
                                        sngDiamondRadiusLites = qDiamondRadiusLites.CurrentFloatValue
                                    End If
                                End If
                                sngTotalLites = sngALites + sngBLites + sngCLites + sngDLites + sngELites + sngFLites + sngDiamondPolygonLites + sngDiamondRadiusLites
                                If sngTotalLites > 1 Then
                                    ' The labor part goes on the unit BOM, while the "Labor - PDL"
                                    ' instruction goes on the grille subassembly. One such pair is
                                    ' added for each qualifying subunit, for every grille bars
                                    ' subassembly.
                                    HoursWindow = 0.16 * sngTotalLites
                                    ' Teutonic Series units of the model named in this test get no
                                    ' PDL labor part or instruction.
                                    If Not (strSeriesType = "Teutonic Series" And UnitModel = "Complementary Forgent - Glastra") Then
                                        mpPDL = New MultilevelBomPart("Manawa Labor+Overhead", HoursWindow)
                                        mbWindow.Parts.Add(mpPDL)
                                        sLinePDL = New MultilevelBomInstruction("Labor - PDL", HoursWindow)
                                        m4.Instructions.Add(sLinePDL)
                                    End If
                                End If
                                ' Reset so one subunit's lite labor never carries into the next.
                                HoursWindow = 0
                            Next
                        End If
                    Next

                    'Expensed parts for complete units
                    If UnitTypeAns = "Complete Unit" Then
                        ' Complete units get one expensed part, chosen by product tree name and
                        ' series: operating, stationary or sliding door groups, each split into
                        ' Latitude, Windquest impact and Windquest non-impact. Product trees not
                        ' listed, and all other series, get none. The part is added once per unit
                        ' BOM.
                        Select Case UnitProductTreeName
                            Case "Casement", "Awnings", "Casement Bay", "Casement Bow", "Double Hung", "Double Slider", "Single Hung", "Single Slider", "Triple Sliders", "Picture Sliders", "Double Hung Bay"
                                If strSeriesType = "Latitude Series" Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-LatitudeOperating", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                ElseIf strSeriesType = "Windquest Series" And bIsImpact Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-WindquestImpactOperating", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                ElseIf strSeriesType = "Windquest Series" Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-WindquestNonImpactOperating", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                End If
                            Case "Casement/Awning Picture", "Casement/Awning Transom", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom"
                                If strSeriesType = "Latitude Series" Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-LatitudeStationary", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                ElseIf strSeriesType = "Windquest Series" And bIsImpact Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-WindquestImpactStationary", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                ElseIf strSeriesType = "Windquest Series" Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-WindquestNonImpactStationary", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                End If
                            Case "Sliding Door"
                                If strSeriesType = "Latitude Series" Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-LatitudeSlidingDoors", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                ElseIf strSeriesType = "Windquest Series" And bIsImpact Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-WindquestImpactSlidingDoors", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                ElseIf strSeriesType = "Windquest Series" Then
                                    ExpensedPart = New MultilevelBomPart("ExpensedParts-WindquestNonImpactSlidingDoors", 1)
                                    mbWindow.Parts.Add(ExpensedPart)
                                End If
                        End Select
                    End If
                End If
            Next
        Next

        'Get Current Back-End Answers
        Dim Species_Color_ExtensionJambAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish", True, "")
        Dim Species_Color_ExtensionJambHeadSeatBoardAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True, "")

        Dim JambDepthAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        Dim JambBaseAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False, "")
        Dim PrepForInstallationAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Prep for Installation", True, "")

        Dim ReplacementPrepAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Replacement Prep", True, "")

        Dim ExteriorCasingAccessoriesAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim ApplyExteriorCasingAccessoriesAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True, "")

        Dim InteriorCasingAccessoriesAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
        Dim ApplyInteriorCasingAccessoriesAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories", True, "")

        Dim HorzMullConnectionAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Horzizontal Mull", "Connection", True, "")
        Dim VertMullConnectionAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Vertical Mull", "Connection", True, "")

        Dim HorzMullTypeAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Horzizontal Mull", "Type", True, "")
        Dim VertMullTypeAns = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Vertical Mull", "Type", True, "")

        'Determine if a frame expander is ordered without exterior casing
        If InstallationPrepAns.Contains("Frame Expander") Then
            ' Evaluated once, after the unit pass, so this flag affects only the wrapping pass.
            If ExteriorCasingAccessoriesAns = "No Casing" Then bIsFrameExpander_ExteriorNoCasing = True
        End If

        ' Wrapping-level flags: the field mull test reads the first window, and the geometric and
        ' radius tests read the sub-mull group taken at the start.
        bIsFieldMull = CC_IsFieldMull(Common.Windows(0))
        bIsGeometricWrapping = CheckIfGeometricWrapping(ESubMullGroup)
        bIsRadiusWrapping = CheckIfRadiusWrapping(ESubMullGroup)

        'If wrapping contains any mulls aside from field mulls
        'set bOnlyFieldmullsForParentWrapping to false
        bOnlyFieldmullsForParentWrapping = True
        ' The flag starts True. It turns False when there is no "Mull Components" BOM, or when any
        ' mull in it has a "Mull Type" instruction other than "FieldMull". Mulls without that
        ' instruction leave it unchanged, so an empty mull BOM keeps it True.
        If Common.MultiLevelBOM("Mull Components") Is Nothing Then bOnlyFieldmullsForParentWrapping = False
        For iMull = 0 To Common.MultiLevelBOM.Count - 1
            If Common.MultiLevelBOM(iMull).Name = "Mull Components" Then
                For Each m17 In Common.MultiLevelBOM(iMull) 'Go through each mull in parent wrapping
                    If m17.Instructions("Mull Type") IsNot Nothing Then
                        If m17.Instructions("Mull Type").Value <> "FieldMull" Then bOnlyFieldmullsForParentWrapping = False
                    End If
                Next
            End If
        Next

        'Determine if wrapping contains at least one special unit
        bAtLeastOneSpecialUnit = False
        ' Stops at the first window whose shape is not Normal. An order made only of normal shapes
        ' leaves the flag False.
        For iShape = 0 To Common.Windows.Count - 1
            If Common.Windows(iShape).Shape <> WindowTypes.Normal Then
                bAtLeastOneSpecialUnit = True
                Exit For
            End If
        Next

        'Add routing codes to wrapping assemblies
        For i = 0 To Common.MultiLevelBOM.Count - 1
            ' Each wrapping-level BOM is routed by name, and the four accessory-style names share
            ' one branch. BOMs whose names match no case get only the quantity and drawing
            ' reference reset.
            mb = Common.MultiLevelBOM(i)
            Dim strInstanceName As String = Common.MultiLevelBOM(i).Name
            r = Common.MultiLevelBOM(i).Routing
            Hours = 0.0

            'If extension jambs are finished, set interior finish to yes
            If ((Species_Color_ExtensionJambAns <> "" And Species_Color_ExtensionJambAns <> "Unfinished") Or (Species_Color_ExtensionJambHeadSeatBoardAns <> "" And Species_Color_ExtensionJambHeadSeatBoardAns <> "Unfinished")) Then
                ' Any extension jamb finish other than empty or "Unfinished" forces interior
                ' finish to "Yes". It runs for every wrapping BOM but depends only on wrapping
                ' answers, so it sets the same value each time.
                InteriorFinishAns = "Yes"
            End If

            ' Quantity and drawing reference are reset here in the same way as for unit
            ' subassemblies.
            Common.MultiLevelBOM(i).Value = 1
            Common.MultiLevelBOM(i).DrawingReferenceID = 0

            'Set BackEnd Vars
            Dim dValueFromWrapping As Single = 0.0
            Dim dValueFromInstanceName As Single = 0.0
            Dim bShouldProcessItems As Boolean = False
            ' bShouldProcessItems is True when the jamb depth exceeds the jamb base after Frac2Num
            ' conversion; an empty answer counts as 0. If Frac2Num gives 4.5625 for depth and 3.25
            ' for base, the flag is set, and interior casing then gets 0.16 hours even when its
            ' answer is "None".
            If JambBaseAns IsNot Nothing AndAlso JambBaseAns <> "" Then
                dValueFromWrapping = CommonConstants.Frac2Num(JambBaseAns)
            End If
            If JambDepthAns IsNot Nothing AndAlso JambDepthAns <> "" Then
                dValueFromInstanceName = CommonConstants.Frac2Num(JambDepthAns)
            End If
            If dValueFromInstanceName > dValueFromWrapping Then
                bShouldProcessItems = True
            End If

            Dim strInstanceNameWithoutExtJamb As String = strInstanceName
            ' Any BOM whose name contains "Extension Jamb" is matched as "Extension Jambs".
            ' strInstanceName keeps the real name for the equality tests that follow.
            If strInstanceName.Contains("Extension Jamb") Then
                strInstanceNameWithoutExtJamb = "Extension Jambs"
            End If
            Select Case strInstanceNameWithoutExtJamb
                Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs", "Mull Components"
                    Dim bIsFrameExpanderExtCasing As Boolean = False
                    ' When units are field mulled and the replacement prep answer mentions an
                    ' expander, exterior casing is kept out of the accessories routes in the
                    ' non-special branch.
                    If bIsFieldMull AndAlso ReplacementPrepAns.Contains("Expander") Then
                        bIsFrameExpanderExtCasing = True
                    End If
                    Dim bNeedsToGoOnToDoor As Boolean = False
                    ' Stops at the first part that CheckIfAccessoryPartCutInAccessoriesDepartment
                    ' accepts. A BOM with no parts leaves the flag False.
                    For Each p In mb.Parts
                        If CheckIfAccessoryPartCutInAccessoriesDepartment(Common, mb, p, bIsGeometricWrapping, bIsRadiusWrapping) Then
                            bNeedsToGoOnToDoor = True
                            Exit For
                        End If
                    Next

                    ' With a special-shaped unit or a geometric wrapping, exterior casing is
                    ' routed from its parts. It gets the accessories route (the second variant for
                    ' Teutonic/Forgent) if any part is cut in accessories, and specials if any
                    ' part is cut there.
                    If strInstanceName = "Exterior Casing/Accessories" And (bAtLeastOneSpecialUnit Or bIsGeometricWrapping) Then
                        If bNeedsToGoOnToDoor Then
                            If Not strSeriesType = "Teutonic Series" And Not strSeriesType = "Forgent Series" Then BOM_AddRouteCodes(r, "Manawa Accessories", 24, 0, 0)
                            If strSeriesType = "Teutonic Series" Or strSeriesType = "Forgent Series" Then BOM_AddRouteCodes(r, "Manawa Accessories 2", 188, 0, 0)
                        End If
                        Dim bNeedsToGoOnToSpecials As Boolean = False
                        For Each p In mb.Parts
                            If CheckIfAccessoryPartCutInSpecials(Common, mb, p, bIsGeometricWrapping, bIsRadiusWrapping) Then
                                bNeedsToGoOnToSpecials = True
                                Exit For
                            End If
                        Next
                        If bNeedsToGoOnToSpecials Then
                            BOM_AddRouteCodes(r, "Manawa Specials", 67, 0, 0)
                        End If
                    Else
                        ' Otherwise, a BOM goes to accessories when the wrapping has non-field
                        ' mulls and the BOM is neither expander exterior casing nor mull
                        ' components. For Teutonic/Forgent the parts are scanned, skipping
                        ' shipping protectors and installation clips. Frame expander parts in the
                        ' no-casing case add cut parts and the scan continues. The first other
                        ' part adds the second accessories route and ends the scan.
                        If Not bOnlyFieldmullsForParentWrapping And Not (strInstanceName = "Exterior Casing/Accessories" And bIsFrameExpanderExtCasing) _
                        And Not (strInstanceName = "Mull Components") Then
                            If Not strSeriesType = "Teutonic Series" And Not strSeriesType = "Forgent Series" Then BOM_AddRouteCodes(r, "Manawa Accessories", 24, 0, 0)
                            If strSeriesType = "Teutonic Series" Or strSeriesType = "Forgent Series" Then
                                For Each p In mb.Parts
                                    If Not p.Description.Contains("Shipping Protector") And Not p.Description.Contains("Installation Clips") Then
                                        If bIsFrameExpander_ExteriorNoCasing AndAlso p.Description.Contains("Frame Expander") Then
                                            BOM_AddRouteCodes(r, "Manawa Cut Parts", 164, 0, 0)
                                        Else
                                            BOM_AddRouteCodes(r, "Manawa Accessories 2", 188, 0, 0)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        ElseIf bNeedsToGoOnToDoor And Not bIsFrameExpanderExtCasing And strInstanceName <> "Mull Components" Then
                            ' Reached for only-field-mull wrappings, expander exterior casing or
                            ' the mull components BOM. The accessories route is added only when
                            ' some part is cut in accessories, the expander flag is False and the
                            ' BOM is not mull components.
                            If Not strSeriesType = "Teutonic Series" And Not strSeriesType = "Forgent Series" Then BOM_AddRouteCodes(r, "Manawa Accessories", 24, 0, 0)
                            If strSeriesType = "Teutonic Series" Or strSeriesType = "Forgent Series" Then BOM_AddRouteCodes(r, "Manawa Accessories 2", 188, 0, 0)
                        End If

                    End If
                    ' The wrapping production line is fetched for each matched BOM, but only the
                    ' mull components code below uses it.
                    ProductionLine = GetProductionLine_Wrapping_Vinyl(Common)

                    If strInstanceName = "Mull Components" Then
                        ' Unless units are field mulled, the first drip cap part routes the whole
                        ' mull components BOM to its line's route. The checks run in the order
                        ' shown, so a line string containing several names takes the first match.
                        ' Forgent gets a route only on the specials line. Exit For stops after
                        ' that first drip cap even when no line matched.
                        For Each p In mb.Parts
                            If p.Description.Contains("Drip Cap") And Not bIsFieldMull Then
                                If ProductionLine.Contains("Casement Line") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r, "Manawa Csmt Sub Asmy", 28, 0, 0)
                                ElseIf ProductionLine.Contains("Hung Line") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r, "Manawa Hung Sub Asmy", 29, 0, 0)
                                ElseIf ProductionLine.Contains("Patio Line") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r, "Manawa Patio Sub Asmy", 45, 0, 0)
                                ElseIf ProductionLine.Contains("Teutonic Series") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r, "Manawa Door Assembly", 218, 0, 0)
                                ElseIf ProductionLine.Contains("Specials Line") Then
                                    BOM_AddRouteCodes(r, "Manawa Specials", 67, 0, 0)
                                End If
                                Exit For
                            End If
                        Next

                        ' Each mull child that is not a field mull, including one with no "Mull
                        ' Type" instruction, goes to specials when any unit is special-shaped.
                        ' Forgent is excluded, and so is Teutonic when bIsUserOnDevServer is True.
                        ' The child then gets its line route. On the specials line, specials is
                        ' added only if absent and the series is neither Teutonic nor Forgent.
                        For Each m18 In Common.MultiLevelBOM(i)
                            MullType = ""
                            If m18.Instructions("Mull Type") IsNot Nothing Then MullType = m18.Instructions("Mull Type").Value
                            If MullType <> "FieldMull" Then
                                r18 = m18.Routing
                                If bAtLeastOneSpecialUnit AndAlso Not (strSeriesType = "Teutonic Series" And bIsUserOnDevServer) _
                                 And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r18, "Manawa Specials", 67, 0, 0)
                                End If
                                If ProductionLine.Contains("Casement Line") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r18, "Manawa Csmt Sub Asmy", 28, 0, 0)
                                ElseIf ProductionLine.Contains("Hung Line") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r18, "Manawa Hung Sub Asmy", 29, 0, 0)
                                ElseIf ProductionLine.Contains("Patio Line") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r18, "Manawa Patio Sub Asmy", 45, 0, 0)
                                ElseIf ProductionLine.Contains("Teutonic") And Not strSeriesType = "Forgent Series" Then
                                    BOM_AddRouteCodes(r18, "Manawa Frame Master", 162, 0, 0)
                                ElseIf ProductionLine.Contains("Specials Line") Then
                                    If Not BOM_CheckRouteCodeExist(m18, "Manawa Specials") Then
                                        If Not strSeriesType = "Teutonic Series" And Not strSeriesType = "Forgent Series" Then
                                            BOM_AddRouteCodes(r18, "Manawa Specials", 67, 0, 0)
                                        End If
                                    End If
                                End If
                                ' Latitude Series mulls whose width instruction is exactly 1 1/2",
                                ' 3" or 6" also go to specials. The doubled quote in each literal
                                ' stands for one inch mark, so the width text must end with it.
                                If m18.Instructions("Mull Width (Fractional Inches)") IsNot Nothing And strSeriesType = "Latitude Series" Then
                                    MullWidth = m18.Instructions("Mull Width (Fractional Inches)").Value
                                    If MullWidth = "1 1/2""" Or MullWidth = "3""" Or MullWidth = "6""" Then
                                        If Not strSeriesType = "Teutonic Series" And Not strSeriesType = "Forgent Series" Then
                                            BOM_AddRouteCodes(r18, "Manawa Specials", 67, 0, 0)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'SET REMAINING HOURS'
                    'add to exterior casing -- Department Casement (include No Casing)
                    Hours = 0.0
                    ' Exterior casing hours: the first matching install answer adds 0.21, 0.2 or
                    ' 0.26, then the apply answer adds 0.13 or 0.2. Contains("J") is
                    ' case-sensitive and tested first. An answer with J, apply "Yes" and prep
                    ' "Yes" sums 0.21 + 0.13 + 0.06 = 0.40. "Frame Expander" with apply "Yes"
                    ' stays at 0.2, because both apply branches exclude it.
                    If ExteriorCasingAccessoriesAns.Contains("J") And strInstanceName = "Exterior Casing/Accessories" Then 'Add .21 labor hours per Jamb to the Department BOM Column (Pro-x) Exterior Casing/Accessories - Install Jamb (Revised 4/13/09): 
                        Hours += 0.21
                    ElseIf ExteriorCasingAccessoriesAns = "Frame Expander" And strInstanceName = "Exterior Casing/Accessories" Then 'Add .2 labor hours per Jamb to the Department BOM Column (Pro-x) Exterior Casing/Accessories - Install Jamb - Expand (Revised 6/6/09)
                        Hours += 0.2
                    ElseIf ExteriorCasingAccessoriesAns <> "No Casing" And ExteriorCasingAccessoriesAns <> "" And strInstanceName = "Exterior Casing/Accessories" Then 'Add .26 labor hours per Jamb to the Department BOM Column (Pro-x) Exterior Casing/Accessories - Expanded Jamb  (Revised 6/16/09)
                        Hours += 0.26
                    End If
                    If ApplyExteriorCasingAccessoriesAns = "Yes" And ExteriorCasingAccessoriesAns.Contains("J") And strInstanceName = "Exterior Casing/Accessories" Then 'Add .13 labor hours per Jamb to the Department BOM Column (Pro-x) Exterior Casing/Accessories - Apply Casing - Parts Accessory (Revised 6/6/09)
                        Hours += 0.13
                    ElseIf ApplyExteriorCasingAccessoriesAns = "Yes" And ExteriorCasingAccessoriesAns <> "Frame Expander" And ExteriorCasingAccessoriesAns <> "No Casing" _
                    And strInstanceName = "Exterior Casing/Accessories" Then 'add .2 labor hours per jamb to the Department BOM Column (Pro-x) Exterior Casing/Accessories - Apply Casing (Revised 6/6/09)
                        Hours += 0.2
                    End If

                    'add to interior casing -- Department Casement - Interior Casing/Accessories
                    If ((InteriorCasingAccessoriesAns <> "None") Or bShouldProcessItems) And strInstanceName = "Interior Casing/Accessories" Then 'Add .16 labor hours per JAMB to the Department BOM Column (Pro-x) Interior Casing/Accessories - Parts Accessory (Revised 6/16/09)
                        ' Interior casing hours: 0.16 when an interior casing is chosen or jamb
                        ' depth exceeds jamb base. A further 0.12 is added when it is applied, its
                        ' answer is neither "None" nor "Frame Expander" and exterior casing is not
                        ' "No Casing", for at most 0.28.
                        Hours += 0.16
                    End If
                    If ApplyInteriorCasingAccessoriesAns = "Yes" And InteriorCasingAccessoriesAns <> "None" And InteriorCasingAccessoriesAns <> "Frame Expander" _
                     And ExteriorCasingAccessoriesAns <> "No Casing" And strInstanceName = "Interior Casing/Accessories" Then 'Add .12 labor hours per Jamb to the Department BOM Column (Pro-x) Interior Casing/Accessories - Apply Interior Parts Accessory (Revised 6/16/09)
                        Hours += 0.12
                    End If

                    'add to exterior casing - department Installation
                    If PrepForInstallationAns = "Yes" And strInstanceName = "Exterior Casing/Accessories" Then 'Add .06 labor hours per Jamb to the Installation BOM Column (Pro-x) Casing/Jambs/Trim - Prep for Installation  (Revised 8/19/09)
                        ' The installation prep hours go on the exterior casing BOM only.
                        Hours += 0.06
                    End If

                    'add to vertical and horizontal mull connection (Latitude Series)/(Windquest Series)
                    If strSeriesType = "Latitude Series" And (HorzMullConnectionAns = "Spread Mull" Or VertMullConnectionAns = "Spread Mull") And strInstanceName = "Mull Components" Then 'Add 1 labor hour per Mull (MW2-200) to the Department BOM Column (Pro-x) for Department Specials  Adjusted based on ETA's (Revised 8/13/09)
                        ' Mull hours scale with Common.Mulls.Count, the full mull collection of
                        ' the wrapping. For example, three Latitude mulls give 3.0 hours with a
                        ' spread mull connection and 0.75 hours otherwise.
                        Hours += 1.0 * Common.Mulls.Count
                    ElseIf strSeriesType = "Latitude Series" And strInstanceName = "Mull Components" Then 'Add 1/4 labor hours per Mull to the Department BOM Column (Pro-x) for Department Spreader Specify Charges Earlier In Sales (Revised 8/19/09)
                        Hours += 0.25 * Common.Mulls.Count
                    End If
                    ' New Labor Hours for Windquest
                    If strSeriesType = "Windquest Series" And (HorzMullConnectionAns = "Structural Mull Kit" Or VertMullConnectionAns = "Structural Mull Kit") And strInstanceName = "Mull Components" Then 'Add 0.5 labor hours per Mull to the Department BOM Column (Pro-x) for Department Spreader(MW4-101) Factory Mull / Structural Mull Kit (EFF: 05/03/12)
                        ' Windquest mull hours are 0.5 per mull for a structural mull kit
                        ' connection, otherwise 1.5 per mull for a factory mull type, otherwise
                        ' 0.5. Two factory mulls give 3.0 hours. Other series add no mull hours.
                        Hours += 0.5 * Common.Mulls.Count
                    ElseIf strSeriesType = "Windquest Series" And (HorzMullTypeAns = "Factory Mull" Or VertMullTypeAns = "Factory Mull") And strInstanceName = "Mull Components" Then 'Add 1.5 labor hours per Mull to the Department BOM Column (Pro-x) for Department Spreader(MW4-101) Factory Mull / Structural Mull Kit (EFF: 05/03/12)
                        Hours += 1.5 * Common.Mulls.Count
                    ElseIf strSeriesType = "Windquest Series" And strInstanceName = "Mull Components" Then 'Add 0.5 labor hours per Mull to the Department BOM Column (Pro-x) for Department Spreader(MW4-101) Factory Mull / Structural Mull Kit (EFF: 05/03/12)
                        Hours += 0.5 * Common.Mulls.Count ' Hardcoded to MW4-101
                    End If

                    ' Forgent wrapping BOMs get no labor-and-overhead part, but the Labor
                    ' instruction below is always added, even when Hours is 0.
                    If Not (strSeriesType = "Forgent Series") Then
                        mp = New MultilevelBomPart("Manawa Labor+Overhead", Hours)
                        mb.Parts.Add(mp)
                    End If

                    sLine = New MultilevelBomInstruction("Labor", Hours)
                    mb.Instructions.Add(sLine)

                    'Check to see if part meets criteria for paint
                    NeedsExteriorCoating = CheckIfAssemblyNeedsExteriorCoating(Common, mb)
                    ' Exterior casing and mull components go to paint when
                    ' CheckIfAssemblyNeedsExteriorCoating accepts them. Interior casing needs
                    ' interior finish "Yes" (possibly forced from the jamb finishes), stock parts
                    ' per CheckIfStockParts, and an extension jamb finish other than "Primed".
                    ' Extension jamb BOMs never go to paint here.
                    If NeedsExteriorCoating And (strInstanceName = "Exterior Casing/Accessories" Or strInstanceName = "Mull Components") Then
                        BOM_AddRouteCodes(r, "Manawa Paint Shop", 8, 0, 0)
                    ElseIf InteriorFinishAns = "Yes" And strInstanceName = "Interior Casing/Accessories" And CheckIfStockParts(mb) _
                        And Species_Color_ExtensionJambAns <> "Primed" Then
                        BOM_AddRouteCodes(r, "Manawa Paint Shop", 8, 0, 0)
                    End If
                Case "Bow/Bay Accessories"
                    ' Bow/bay accessories always take specials and a fixed 4 hours of labor,
                    ' recorded as both a part and an instruction.
                    BOM_AddRouteCodes(r, "Manawa Specials", 67, 0, 0)

                    Hours = 4.0 'Add 4 labor hours per unit (adds $160 to cost)
                    mp = New MultilevelBomPart("Manawa Labor+Overhead", Hours)
                    mb.Parts.Add(mp)

                    sLine = New MultilevelBomInstruction("Labor", Hours)
                    mb.Instructions.Add(sLine)

                    'Based on exterior paint selection and coating requirements assign the details accordingly
                    NeedsExteriorCoating = CheckIfAssemblyNeedsExteriorCoating(Common, mb)
                    ' Paint requires either an exterior coating answer of "Yes" with coating
                    ' needed, or interior finish "Yes" with stock parts.
                    If (ExteriorCoatingAns = "Yes" And NeedsExteriorCoating) Or (InteriorFinishAns = "Yes" And CheckIfStockParts(mb)) Then
                        BOM_AddRouteCodes(r, "Manawa Paint Shop", 8, 0, 0)
                    End If

                    'Choose which Line to route the frames to
                    If bIsCasementBay Or bIsCasementBow Then
                        ' The frame line follows the first window's bay/bow flags. A bow/bay
                        ' accessories BOM with none of those flags set gets no line route.
                        BOM_AddRouteCodes(r, "Manawa Csmt Sub Asmy", 28, 0, 0)
                    ElseIf bIsDoubleHungBay Then
                        BOM_AddRouteCodes(r, "Manawa Hung Sub Asmy", 29, 0, 0)
                    End If

                Case "Parent Window Assembly Instructions"
                    'Add Releasing View Instructions
                    If mb.Instructions("Releasing View") Is Nothing AndAlso CasingJambsTrim_DisplayUnit = "Wall Display" Then
                        ' Only wall displays whose parent instructions lack a releasing view get
                        ' the display releasing view. It is then read back and copied to every
                        ' subassembly through AddAssembyInstructionToAllSubassemblies, so it must
                        ' be added before that call.
                        AddNewAssemblyInstruction(mb, "Releasing View", "2100W - Bradedor Displays")
                        AddAssembyInstructionToAllSubassemblies(mb, mb.Instructions("Releasing View"))
                    End If
            End Select
        Next

    End Sub

End Class

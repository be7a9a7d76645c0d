' Decides how one assembly of a multilevel bill of materials, and then each of its child
' assemblies, is routed and labelled for a component-part or loose-part order. It reads answers
' from the first window of Common and from every window of oMainCommon to set product flags, such
' as radius or direct set, radius door, loose saddle, 2x2 product and bay or casement extension.
' Many combinations of these flags and assembly names end the call early. Otherwise it walks the
' assembly's parts and writes per-part list, label and return-department instructions, plus
' releasing views and lead times. It then rebuilds the routing for bundling, paint, packaging,
' displays or a parent master route. The recursive call over child assemblies comes last, so every
' early Exit Sub also leaves the whole subtree below that assembly untouched.
Imports System.Math
Imports System.IO
Imports TormeVex
Imports TormeVex.Scheduling
Imports System.Text.RegularExpressions
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Partial 13"
    ''' <summary>
    ''' oMainCommon supplies the main order's windows, which drive corner grouping, extension
    ''' detection and the IsForgent and IsVistaLuxe flags. Common supplies the component part's
    ''' first window, whose questions set most other flags, and its MultiLevelBOM, whose first entry
    ''' is the main product. oAssembly is the node being processed. The recursion at the end passes
    ''' the same two objects down unchanged, so every flag is recomputed for each child assembly.
    ''' </summary>
    Private Sub AddComponentPartPackagingScheduleAndRoutings2(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)

        ' QuestionValue starts as the product code, and a missing code becomes an empty string so
        ' the later Contains and StartsWith calls have a string to work on. The Glass Only and
        ' Screen branches below may overwrite it, and the Select Case on it decides whether the
        ' part loop runs at all.
        Dim QuestionValue As String = Common.ProductCode
        If QuestionValue Is Nothing Then QuestionValue = ""

        ' Each of the four early exits returns before the recursive loop at the bottom, so the
        ' matched assembly and all of its children keep their routing as it is. Examples are loose
        ' jambs on the multi-slide door production line, the three kit assemblies when the first
        ' main window passes CC_IsVistaLuxeAL, and a main product that is both not manufactured
        ' and not shipped.
        If oAssembly.Name = "Loose Jambs" AndAlso GetInstructionValues(oAssembly.Instructions("Production Line")) = "MultiSlide Door Assembly" Then
            Exit Sub
        ElseIf oMainCommon.Windows.Count > 0 AndAlso CC_IsVistaLuxeAL(oMainCommon.Windows(0)) _
            AndAlso (oAssembly.Name = "Pivot Hardware Kit" Or oAssembly.Name = "Job Box" Or oAssembly.Name = "PDL Bars") Then
            Exit Sub
        ElseIf oAssembly.Name = "Glass" And Common.Windows.Count = 0 Then
            ' Glass is only excluded here when Common has no windows. With windows, a Glass
            ' assembly still passes the flag setup and exits later, in the block that also handles
            ' the Glass Only answer.
            Exit Sub
        ElseIf Not Common.MultiLevelBOM(0) Is Nothing _
            AndAlso GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Manufacturing Branch Override")) = "Not Manufactured" _
            AndAlso GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Shipping Branch Override")) = "Not Shipped" Then
            ' Both override instructions on the main product must hold at once. A product that is
            ' not manufactured but is still shipped carries on through the routing logic.
            Exit Sub
        End If

        'declare variables:
        Dim IsEvoOperatorKit As Boolean = False
        ' These two kit flags get no initializer here because both are reset to False just before
        ' the kit check below. IsEvoOperatorKitAssembly can also be switched on later from inside
        ' the part loop.
        Dim IsEvoOperatorKitParent As Boolean
        Dim IsEvoOperatorKitAssembly As Boolean
        Dim IsSpecialOrder As Boolean = False
        Dim IsStandAloneAlumExt As Boolean = False
        Dim IsForgent As Boolean = False
        Dim IsScreen As Boolean = False
        Dim IsVistaLuxe As Boolean
        Dim IsDoor As Boolean = False
        Dim IsWood As Boolean = False
        Dim IsPanelInsert As Boolean = False

        ' When Common has no windows, the three question values and PurchasePart stay empty, so
        ' every later comparison against a specific answer simply fails.
        Dim QuestionValue1 As String = ""
        Dim QuestionValue2 As String = ""
        Dim QuestionValue3 As String = ""
        Dim PurchasePart As String = ""

        ' Every component-part flag in this block comes from Common.Windows(0) only. With no
        ' windows they all stay False, which also keeps later Windows(0) lookups that depend on
        ' IsWood from indexing an empty collection.
        If Common.Windows.Count > 0 Then

            'if component part kit:
            '  the kit is for 2 separate things: field service part replacement and other work orders.
            '  the control question selection is placed in the "Unit Type" question of the component part group.
            QuestionValue1 = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type")

            QuestionValue2 = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Type")
            ' If the Component Part Type answer is blank, the Replacement Component Part Type
            ' answer is used instead, so QuestionValue2 carries whichever of the two was answered.
            If QuestionValue2 = "" Then QuestionValue2 = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part Type")
            QuestionValue3 = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part")

            'controlling answer for field service part replacements
            Dim bIsFieldService As Boolean = CC_IsFieldService(Common.Windows(0))
            Dim sReplacementItem As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Item")
            ' For a field service unit with a non-blank Replacement Item, that answer replaces
            ' Unit Type. For example, a replacement item of "Sash" makes QuestionValue1 "Sash",
            ' and the later Component Part Kit tests then no longer match.
            If bIsFieldService And sReplacementItem <> "" Then
                QuestionValue1 = sReplacementItem
            End If

            'they chose Glass Only
            If CC_IsStandAloneComponentPartsGlass(Common.Windows(0)) Then
                QuestionValue1 = "Glass Only"
                QuestionValue = "Glass Only"
            End If

            'is it an Evo operator kit
            If CC_IsEvoOperatorKit(Common.Windows(0)) Then IsEvoOperatorKit = True

            'is it a special order item?
            If CC_IsSpecialOrderItem(Common.Windows(0)) Then IsSpecialOrder = True
            ' PurchasePart only matters together with IsSpecialOrder: a special order whose
            ' Purchase answer is "Yes" leaves the method before any routing is touched.
            PurchasePart = GetQuestionCurrentBackEndValue(Common.Windows(0), "Part", "Purchase")

            'is it a stand alone
            IsStandAloneAlumExt = CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows(0))
            ' Each stand-alone flag feeds a different branch later on. IsWood drives the glazing
            ' bead and radius checks, IsPanelInsert blocks the Destination rewrite, and
            ' IsStandAloneAlumExt keeps the multi-slide door workstation in the filtered routing.
            IsWood = CC_IsStandAloneComponentPartsWoodPart(Common.Windows(0))
            IsPanelInsert = CC_IsStandAloneComponentPartsPanelInsert(Common.Windows(0))
            IsScreen = CC_IsStandAloneComponentPartsScreen(Common.Windows(0))

            'is it a door unit
            If CC_IsDoor(Common.Windows(0)) Then IsDoor = True

            'they chose Screen Only
            If CC_IsStandAloneComponentPartsScreen(Common.Windows(0)) Then
                QuestionValue1 = "Screen"
                QuestionValue = "Screen"
            End If
        End If

        ' Both kit roles are recomputed for every assembly in the recursion. Only an assembly that
        ' has parts can be the kit parent, when its name is exactly the kit name, or a cover
        ' assembly, when its name contains "Operator Cover".
        IsEvoOperatorKitParent = False
        IsEvoOperatorKitAssembly = False
        If IsEvoOperatorKit And oAssembly.Parts.Count > 0 Then
            If oAssembly.Name = "Evo Operator Kit" Then
                IsEvoOperatorKitParent = True
            ElseIf oAssembly.Name.Contains("Operator Cover") Then 'this is the ASSEMBLY for each individual cover
                IsEvoOperatorKitAssembly = True
            End If
        End If

        'now loop thru the windows
        IsVistaLuxe = False
        Dim ProductType As String = ""

        ' IsForgent and IsVistaLuxe become True if any main window matches and never switch back.
        ' ProductType is overwritten on each pass, so only the last window's Route to Displays
        ' answer reaches the display checks near the end.
        For Each oWin As AWindow In oMainCommon.Windows

            'set a flag that determines if any of the windows are set to our complementary forgent unit
            Dim Model As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Model")
            If Model = "Complementary Forgent - Wood" Then
                IsForgent = True
            End If

            ProductType = GetQuestionCurrentBackEndValue(oWin, "Internal Use", "Route to Displays") 'Determines if unit is standalone display unit in the Paint Warehouse
            If oWin.SeriesName = "VistaLuxe Collection" Then
                IsVistaLuxe = True
            End If
        Next

        'more decision making variables....
        Dim IsLoosePart As Boolean = False
        ' IsLoosePart is read only in the packaging branch, where it decides whether the first
        ' window's Unit BOM also gets the packaging releasing view.
        If Common.MultiLevelBOM.Count > 0 AndAlso GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Loose")) = "Order Loose" Then
            IsLoosePart = True
        End If

        ' Loose sash-component astragal parts (Panel Astragal or Astragal Margin Cover) are left
        ' with their routing untouched.
        If oAssembly.Name = "Loose Component Parts" AndAlso _
        QuestionValue2 = "Sash Components" AndAlso (QuestionValue3 = "Panel Astragal" Or QuestionValue3 = "Astragal Margin Cover") Then
            Exit Sub
        End If

        'they chose LOOSE SADDLE ONLY
        If QuestionValue2 = "Saddle Only" Then Exit Sub

        'is it a special order item?
        If IsSpecialOrder AndAlso PurchasePart = "Yes" Then
            Exit Sub
        End If

        ' IsFieldMullSteel only becomes True when a part is switched to the pass-through
        ' destination. It then stops the later blanket reset of that part's Return Department to
        ' Bundling.
        Dim IsFieldMullSteel As Boolean = False
        Dim IsRadiusDirectSet As Boolean = False
        Dim IsRadiusDoor As Boolean = False
        Dim OnlyOneWindow As Boolean = True

        'is it Only ONE window that was whacked on a PDG? or is it a corner?
        If Not oMainCommon Is Nothing Then
            If oMainCommon.Windows.Count > 0 Then
                Dim smg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oMainCommon.Windows(0))
                If Not smg Is Nothing Then
                    For Each oWin As AWindow In smg.WIDs
                        If oWin.Shape = WindowTypes.Corner Then
                            If Not (CC_IsCornerOnRightSide(oWin) OrElse CC_IsCornerOnLeftSide(oWin)) Then Continue For
                        End If
                        OnlyOneWindow = False
                        GoTo ContinueIt
                    Next
                End If
            End If
        End If

' The jump target sits just before the extension flags, so the early break and the normal
' fall-through both carry on from the same place.
ContinueIt:
        Dim IsCE_VLExtension As Boolean = False
        Dim IsBayExtension As Boolean = False

        ' The order of the tests matters. "Casement Rectangle Bay" also contains "Bay", so it is
        ' checked first and marks a casement extension rather than a bay one. Both flags are only
        ' evaluated for an assembly named exactly "Extension Jamb", and a later window can set the
        ' other flag too.
        If oAssembly.Name = "Extension Jamb" Then
            For Each xwin As AWindow In oMainCommon.Windows
                Dim ShortDesc As String = xwin.ShortDescription
                If ShortDesc.Contains("Casement Rectangle Bay") Or ShortDesc.Contains("Casement Rectangle Bow") Then
                    IsCE_VLExtension = True
                ElseIf ShortDesc.Contains("Bay") Then
                    IsBayExtension = True
                End If
            Next
        End If

        ' Radius detection only runs when the window test above found a real neighbour. Inside it,
        ' the listed jamb, casing, mull, corner and vinyl assemblies (or product codes) are
        ' checked by their route codes or releasing view, while field mull hardware and steel are
        ' kept out.
        If Not OnlyOneWindow Then
            If oAssembly.Name.Contains("Extension Jamb") Or oAssembly.Name.Contains("Exterior Casing") Or oAssembly.Name.Contains("Back Band") Or oAssembly.Name.Contains("Sill Nosing") Or oAssembly.Name.Contains("Mull") Or _
                oAssembly.Name.Contains("Corner Accessories") Or oAssembly.Name.Contains("Corner Post Kit") Or QuestionValue = "Corner Kit" Or QuestionValue = "Corner Post Kit" Or QuestionValue = "Corner Glazing Kit" Or _
                QuestionValue = "Vinyl Accessories" Or oAssembly.Name.Contains("Interior Casing") Or oAssembly.Name = "Jamb Cover" Or oAssembly.Name = "Filler" Then
                If Not QuestionValue = "Field Mull Hardware" And Not QuestionValue.Contains("Field Mull Steel") Then
                    'is it a radius cut part or a direct set?
                    If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") Or _
                        BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") Or _
                        GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2066W - Radius and Direct Sets" Then
                        IsRadiusDirectSet = True
                    ElseIf QuestionValue1 = "Component Part Kit" Then
                        IsRadiusDirectSet = True
                    End If

                    'Radius door or radius operator with a curve other than frameless (e.g. radius double hung with a curve of...Estate Saw Tooth - 06.3156 in.)
                    If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius Door Assembly") Or _
                        BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius Door Master") Or _
                        GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2103W - Bradedor Radius Doors" Then
                        IsRadiusDoor = True
                    End If
                End If
            Else
                ' And binds tighter than Or here, so the test reads as (kit answer and assembly
                ' route) or master route or releasing view. For example, an assembly that is not a
                ' kit but already carries the master route still becomes a radius direct set.
                If QuestionValue1 = "Component Part Kit" And BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Assembly") _
                   Or (BOM_CheckRouteCodeExist(oAssembly, "Bradedor Radius and Direct Set Master") _
                       Or GetInstructionValues(oAssembly.Instructions("Releasing View")) = "2066W - Radius and Direct Sets") Then
                    IsRadiusDirectSet = True
                End If
            End If
        End If

        If IsDoor AndAlso IsRadiusDirectSet And QuestionValue1 = "Component Part Kit" And QuestionValue2.Contains("Glazing Bead") Then
            'setting  BOM level unit: unit doesn't have glazing bead
            IsRadiusDirectSet = True
        End If

        ' A stand-alone aluminium extrusion counts as a radius direct set only when its Radius
        ' instruction is "Yes". Otherwise it keeps the ordinary bundling path.
        Dim UseStandAloneAlumExtLogic As Boolean = (IsStandAloneAlumExt And GetInstructionValues(oAssembly.Instructions("Radius")) = "Yes")

        If UseStandAloneAlumExtLogic = True Then IsRadiusDirectSet = True

        ' IsWood can only be True when Common has a window, so indexing Windows(0) here always
        ' finds one.
        If IsWood Then
            If GetQuestionCurrentBackEndValue(Common.Windows(0), "Component Parts", "For Radius/Geometric Unit") = "Yes" Then IsRadiusDirectSet = True
        End If

        'FIND THE PARENT ASSEMBLY CALLED "JAMBS" OR "MULLS" OR "SADDLE", ETC. OTHERWISE THE COMPONENT PART 
        '"TOP", "LEFT", "RIGHT"IS NOT ROUTED TO THE "EXTERIOR CASING/ACCESSORIES" ASSEMBLY

        Dim ParentBomForComponentPart As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(Common, oAssembly)
        ' From here on, when no parent is found, the variable points at oAssembly itself. Master
        ' routes, lead times and releasing views meant for the parent are then written onto the
        ' assembly being processed.
        If ParentBomForComponentPart Is Nothing Then ParentBomForComponentPart = oAssembly


        'ADD ROUMNTED SADDLE LOGIC HERE******
        Dim UseLooseSaddleLogc As Boolean = False
        Dim UseLooseMidRailInsideSillLogic As Boolean = False

        ' The loose saddle path needs a sill-named assembly (or sill-named parent) with no
        ' component windows, and the assembly must not sit under Exterior Casing/Accessories. When
        ' IsVistaLuxe is set, the same shape also needs profile 4520, and it selects the mid-rail
        ' inside-sill path instead; the two flags never both come from one pass.
        If Not IsVistaLuxe Then
            If oAssembly.Name.StartsWith("Sill ") And Common.Windows.Count = 0 And Not ParentBomForComponentPart.Name.Contains("Exterior Casing/Accessories") Then
                UseLooseSaddleLogc = True
            ElseIf Not ParentBomForComponentPart Is Nothing AndAlso ParentBomForComponentPart.Name.StartsWith("Sill ") And Common.Windows.Count = 0 Then
                UseLooseSaddleLogc = True
            End If
        ElseIf IsVistaLuxe Then
            If (oAssembly.Name.StartsWith("Sill ") And Common.Windows.Count = 0 And Not ParentBomForComponentPart.Name.Contains("Exterior Casing/Accessories") _
                Or Not ParentBomForComponentPart Is Nothing AndAlso ParentBomForComponentPart.Name.StartsWith("Sill ") And Common.Windows.Count = 0) _
                AndAlso GetInstructionValues(oAssembly.Instructions("Profile")) = "4520" Then
                UseLooseMidRailInsideSillLogic = True
            End If
        End If
        ' Unlike IsPanelInsert, which reads the component's own window, this flag tests the first
        ' main window. It lets a panel-insert main product reroute all of its component assemblies
        ' to a parent master.
        Dim Is2x2Product As Boolean = False
        If oMainCommon.Windows.Count > 0 AndAlso CC_IsStandAloneComponentPartsPanelInsert(oMainCommon.Windows(0)) Then
            Is2x2Product = True
        End If

        'if the main product is a panel insert then don't let cutstock go to anything other than bundling
        'can-not delete the routing... because cutstock gets its dispositioning instructions from the routing
        If oAssembly.Name = "Cutstock" Then
            Exit Sub
        End If

        'exit right away if other product
        If Common.Windows.Count > 0 AndAlso CC_IsOtherShape(Common.Windows(0)) Then
            Exit Sub
        End If

        'exit right away if loose panel or sash
        If Not Common Is Nothing AndAlso QuestionValue.Contains("Panel") And Not QuestionValue.Contains("Panel Stay") And QuestionValue2.Length = 0 Then
            Exit Sub
        End If

        'ROUTING FILTER LOGIC
        'Exit right away is the assembly is one of these.
        If oAssembly.Name = "Jambliner" Or oAssembly.Name.StartsWith("Grille") Or oAssembly.Name.Contains("Wood Removable") Or oAssembly.Name = "Slider Window Tracks" Then
            Exit Sub
        End If

        'if assembly has no parts, remove the routing from the unit which will not release/pick/enter anything
        'also, check to see if it is just one of the assemblies with no parts so the routing is not cleared out
        If oAssembly.Parts.Count = 0 AndAlso _
            Not (oAssembly.Name = "Loose Jambs" And (GetInstructionValues(oAssembly.Instructions("Production Line")) = "Radius and Direct Set Assembly" Or GetInstructionValues(oAssembly.Instructions("Production Line")) = "Radius Door Assembly")) _
        And Not (IsRadiusDirectSet Or IsRadiusDoor) _
        AndAlso Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Displays") _
        And Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Loose Sash Master") _
        And Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Casement Loose Sash Master") _
        And Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Sliding Window Master") _
        And Not (IsDoor And QuestionValue1 = "Sill Only") _
        AndAlso oAssembly.Name <> "Common Instructions" Then

            Dim ArrOfWorkstations As New ArrayList
            oAssembly.Routing = ArrOfWorkstations
        End If

        ' With no component windows, this jump skips the product-line lookup, which indexes
        ' Windows(0), and the storm and glass exits. A windowless Glass assembly was already
        ' dropped near the top.
        If Common.Windows.Count = 0 Then GoTo SkipIt

        Dim My_ProductLineName As String = CustomString("ReturnWindowProductName", Nothing, Common.Windows(0))

        If oAssembly.Name = "Storm Window Combination" Or QuestionValue1 = "Combination Only" Then
            Exit Sub
        End If
        If oAssembly.Name = "Glass" Or QuestionValue1 = "Glass Only" Then
            Exit Sub
        End If
SkipIt:

        ' Parts are only processed when the assembly has some and carries no RemoveAssembly
        ' instruction. Otherwise the call goes straight to the recursion.
        If oAssembly.Parts.Count > 0 And oAssembly.Instructions("RemoveAssembly") Is Nothing Then

            ' Every listed product code is an empty case: screens, frames, panels, sashes, glass
            ' and grilles get no routing or label work at this level. Only Case Else runs the part
            ' loop.
            Select Case QuestionValue
                Case "Screen"
                Case "Screen 2"
                Case "Screen with Astragal"
                Case "Frame"
                Case "Operating Panel"
                Case "Operating Panel with Astragal"
                Case "Stationary Panel"
                Case "Stationary Panel LH"
                Case "Stationary Panel RH"
                Case "Door Panel 1"
                Case "Door Panel 2"
                Case "Door Panel 3"
                Case "Door Panel 4"
                Case "Door Panel 5"
                Case "Door Panel 6"
                Case "Door Panel 7"
                Case "Door Panel 8"
                Case "Door Panel 9"
                Case "Door Panel 10"
                Case "Door Panel 11"
                Case "Door Panel 12"
                Case "Door Panel 13"
                Case "Door Panel 14"
                Case "Door Panel 15"
                Case "Door Panel 16"
                Case "Door Panel 17"
                Case "Door Panel 18"
                Case "Bottom Sash"
                Case "Top Sash"
                Case "Removable Grille"
                Case "Operating Grille 1"
                Case "Operating Grille 2"
                Case "Stationary Grille 1"
                Case "Stationary Grille 2"
                Case "Grille 1"
                Case "Grille 2"
                Case "Grille 3"
                Case "Grille 4"
                Case "Grille 5"
                Case "Grille 6"
                Case "Grille 7"
                Case "Grille 8"
                Case "Grille 9"
                Case "Grille 10"
                Case "Grille 11"
                Case "Grille 12"
                Case "Grille 13"
                Case "Grille 14"
                Case "Grille 15"
                Case "Grille 16"
                Case "Grille 17"
                Case "Grille 18"
                Case "Stationary Grille"
                Case "Active Grille"
                Case "Accessory Pack"
                Case "Right Sash"
                Case "Left Sash"
                Case "Left Glass"
                Case "Right Glass"
                Case "Right/Center Sash"
                Case "Left/Center Sash"
                Case "Left/Center Glass"
                Case "Right/Center Glass"
                Case "Center Sash"
                Case "Center Glass"
                Case "Center Grille"
                Case "Right/Center Grille"
                Case "Left/Center Grille"
                Case "Left Grille"
                Case "Right Grille"
                Case Else

                    ' mainProduct is the first BOM of Common. Its Series, Loose and Releasing View
                    ' instructions steer the loose-list choice and the bundling views below.
                    Dim mainProduct As MultilevelBom = Common.MultiLevelBOM(0)
                    'now, put the label and return loop in there in case no assembly label exists we can grab part labels/ return values and put them in there
                    Dim UseAL As Boolean = False
                    Dim FoundMachine As Boolean = False
                    ' This starts from the stand-alone paint/stain answer and can only flip to
                    ' True during the part loop. Once True it stays set for the later parts and
                    ' makes the packaging branch use the paint packaging route.
                    Dim standAlone_PaintOrStain As Boolean = False

                    If Common.Windows.Count > 0 Then
                        standAlone_PaintOrStain = CC_IsStandAloneComponentPartsPaintStain(Common.Windows(0))
                    End If

                    ' UseAL records whether any part passed the filter, and FoundMachine records
                    ' whether any part took the machine path. After the loop these two flags
                    ' choose between the packaging branch and the bundling branch for the whole
                    ' assembly.
                    For Each pt As MultilevelBomPart In oAssembly.Parts
                        'if none of its parts need to be painted by Bundling
                        'if it is a blstr it's not going to bundling
                        If (Not (GetInstructionValues(pt.Instructions("Color")) = "Mill" And GetInstructionValues(pt.Instructions("BOM_MillPartForPaintedPart")) = "True") _
                            Or (GetInstructionValues(pt.Instructions("Profile")) = "BU118" Or GetInstructionValues(pt.Instructions("Profile")) = "BU154")) _
                                AndAlso (Not pt.ID = "Bradedor Labor" And Not pt.ID = "Bradedor Overhead" And Not (GetInstructionValues(pt.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(pt.Instructions("Color")) = "Mill" And GetInstructionValues(pt.Instructions("BOM_MillPartForPaintedPart")) = "True" And Not (GetInstructionValues(pt.Instructions("Profile")) = "BU118" Or GetInstructionValues(pt.Instructions("Profile")) = "BU154")) And Not pt.Description.Contains("PDL Bars")) Then
                            UseAL = True

                            'see if it is a BPT for the stained part
                            If Not standAlone_PaintOrStain Then
                                'let's check this part number to see if it's a BPT if the product is a painted/stained product and other parts are "MILL"
                                Dim PaintStainPartNum As String = ""
                                ' The profile rows for the part number are scanned, and any
                                ' first-column value starting with "BPT" marks the product as
                                ' paint/stain. The lookup is only done while the flag is still
                                ' False.
                                Dim paintStainProf As System.Data.DataTable = CSSharedFunctions.BOM_GetProfileByPartNumber(LibraryObject, pt.ID)
                                If Not paintStainProf Is Nothing Then
                                    For Each StainPaint As DataRow In paintStainProf.Rows
                                        If Not StainPaint Is Nothing AndAlso Not StainPaint(0) Is Nothing Then
                                            If StainPaint(0).ToString.StartsWith("BPT") Then
                                                standAlone_PaintOrStain = True
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            Dim waste123_wood As Boolean = False
                            Dim BPT2_partnumber As String = pt.ID

                            'check to see if a part is a aluminum extrusion or a mill part is the same as the wood 
                            If GetInstructionValues(pt.Instructions("Part Class")) = "Aluminum Extrusion" And GetInstructionValues(pt.Instructions("Profile")) = BPT2_partnumber AndAlso Common.Windows.Count > 0 Then
                                Dim ksp As New MultilevelBomPartList
                                ksp.Add(pt)
                                LookupTrackpointValue_PaintedExtrusionID(Common, Common.Windows(0), ksp, oAssembly)
                            End If

                            ' Four cases switch a part from the 1205W path to 1203W: an end cap
                            ' sill nosing, a glazing bead holder for a glazing-bead or wood order,
                            ' field mull steel, or a field mull wood/metal B5113 part on a Classic
                            ' series. DoAdd1203W forces the machine path below, and only 1205W
                            ' parts get the waste-factor check.
                            Dim DoAdd1205W As Boolean = True

                            Dim DoAdd1203W As Boolean = False
                            If GetInstructionValues(pt.Instructions("Part Type")) = "End Cap Sill Nosing" Then
                                DoAdd1205W = False
                                DoAdd1203W = True
                            ElseIf GetInstructionValues(pt.Instructions("Part Type")) = "Glazing Bead Holder" And (QuestionValue2 = "Glazing Bead" Or IsWood) Then
                                DoAdd1205W = False
                                DoAdd1203W = True
                            ElseIf QuestionValue.StartsWith("Field Mull Steel") Then
                                DoAdd1205W = False
                                DoAdd1203W = True
                            ElseIf QuestionValue.StartsWith("Field Mull Wood/Metal") AndAlso GetInstructionValues(pt.Instructions("Profile")) = "B5113" AndAlso GetInstructionValues(mainProduct.Instructions("Series")).Contains("Classic") Then
                                DoAdd1205W = False
                                DoAdd1203W = True
                            End If

                            If DoAdd1205W Then
                                'check the waste factor of the part
                                Dim sar As DataTable = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, pt.ID, "wastefactor")

                                ' When DoAdd1205W holds, pt.ID is restored from the value captured
                                ' before the painted-extrusion lookup, so an ID change from that
                                ' lookup does not carry past this point.
                                pt.ID = BPT2_partnumber 'reset the partnumber back to what it was
                                If Not sar Is Nothing Then
                                    For Each rr As DataRow In sar.Rows
                                        ' The DBNull test comes before the comparison, so an empty
                                        ' WasteFactor field is skipped rather than compared. Any
                                        ' row equal to 79 sets waste123_wood, which keeps the part
                                        ' off the cut-length machine path unless another clause of
                                        ' that test applies.
                                        If Not rr Is Nothing AndAlso Not rr("WasteFactor") Is Nothing AndAlso Not IsDBNull(rr("WasteFactor")) AndAlso rr("WasteFactor") = 79 Then
                                            waste123_wood = True
                                        End If
                                    Next

                                End If
                            End If

                            'find if there is a warehouse pick list for the part
                            Dim is1352_warehousePickListProfiles As Boolean = False
                            Dim dtbl1207_warehousePickList As DataTable = CSSharedFunctions.BOM_GetWarehousePicklistProfiles(LibraryObject)
                            If Not dtbl1207_warehousePickList Is Nothing AndAlso dtbl1207_warehousePickList.Rows.Count > 0 Then
                                ' Apostrophes in the profile are doubled for the DataTable filter
                                ' syntax; for example, profile AB'1 becomes 'AB''1'. A row with
                                ' Part Number '*' counts as a match for any part with that
                                ' profile, and any match keeps the part off the cut-length path.
                                Dim dataRows As DataRow() = dtbl1207_warehousePickList.Select(String.Format("[Profile] = '{0}' AND ([Part Number] = '{1}' OR [Part Number] = '*')", Replace(GetInstructionValues(pt.Instructions("Profile")), "'", "''"), ""))
                                If Not dataRows Is Nothing AndAlso dataRows.Length > 0 Then
                                    is1352_warehousePickListProfiles = True
                                End If
                            End If


                            'find out if its a Bpt code or something we dont need
                            Dim PartType1 As String = GetInstructionValues(pt.Instructions("Part Type"))

                            ' A part carrying the 4216-covers instruction marks this assembly as a
                            ' kit assembly, and the flag stays set for later parts and for the
                            ' routing choice. For the kit parent, the waste flag is cleared,
                            ' although the parent is kept off the cut-length clause anyway.
                            If Not pt.Instructions("Applied to 4216 Covers before shipping") Is Nothing And Not IsEvoOperatorKitParent Then
                                IsEvoOperatorKitAssembly = True
                            ElseIf IsEvoOperatorKitParent Then
                                waste123_wood = False
                            End If

                            ' Or binds looser than And and AndAlso, so this reads as (a numeric
                            ' cut length on a part that is not weatherstrip, nail fin or drip cap,
                            ' with no waste, pick-list or kit-parent flag) or any radius, door or
                            ' kit-assembly flag, or support brackets, insulated platform, special
                            ' order or 1203W. IsNumeric is only reached when Cut Length exists.
                            If (Not pt.Instructions("Cut Length") Is Nothing And Not (PartType1.Contains("Weatherstrip") Or PartType1 = "Nail Fin" Or PartType1 = "Drip Cap")) AndAlso IsNumeric(pt.Instructions("Cut Length").Value) And Not waste123_wood And Not is1352_warehousePickListProfiles And Not IsEvoOperatorKitParent Or _
                                (IsRadiusDirectSet Or IsRadiusDoor Or IsEvoOperatorKitAssembly) _
                                Or PartType1 = "Support Brackets" Or PartType1 = "Insulated Platform" Or IsSpecialOrder Or DoAdd1203W Then

                                ' One machine part is enough to send the whole assembly down the
                                ' bundling branch after the loop, even if other parts were put on
                                ' the packaging lists.
                                FoundMachine = True

                                'attach the "radius" labels
                                Dim IsPartPainted As String = ""

                                'adding the species between the title and the color and statement like painted white/ mill and clear window grade white oak
                                'because it is really a wood field part in this category

                                Dim CM_color As String = GetInstructionValues(pt.Instructions("Color"))
                                Dim CM_Species As String = GetInstructionValues(pt.Instructions("Species"))
                                If CM_Species.Length = 0 Then CM_Species = GetInstructionValues(pt.Instructions("Interior Species"))
                                If CM_Species.Length > 0 Then IsPartPainted = CM_Species & " "
                                If PartType1.Length > 0 Then IsPartPainted = IsPartPainted & PartType1 & " "
                                If CM_color.Length > 0 Then IsPartPainted = IsPartPainted & CM_color

                                If Not oAssembly.Instructions("Interior Paint Color") Is Nothing Then
                                    Dim PaintSpecify As String = oAssembly.Instructions("Interior Paint Color").Value

                                    If PaintSpecify = "Double Coat Clear (Water Based)" AndAlso PaintSpecify.Length > 0 Then
                                        IsPartPainted += " (Water Based)"
                                    End If
                                End If

                                'only add it if it is not already in the description....
                                If pt.Description.Contains(CM_Species) = False And CM_Species.Length > 0 Then _
                                    pt.Description = pt.Description & " " & CM_Species
                                If GetInstructionValues(pt.Instructions("Part Not Visible")) <> "True" Then
                                    If pt.Description.Contains(CM_color) = False And CM_color.Length > 0 Then _
                                        pt.Description = pt.Description & " " & CM_color
                                End If

                                Dim bolUnfinishedVL As Boolean = False

                                ' bolUnfinishedVL is set when any part under the parent assembly
                                ' has a color other than Unfinished, Primed Latex or blank. Only
                                ' glazing bead holder assemblies on wood orders are checked, and a
                                ' True value sends the part to paint bundling below.
                                If oAssembly.Name.Contains("Glazing Bead Holder") = True And IsWood = True Then
                                    For Each mlb As MultilevelBom In ParentBomForComponentPart
                                        For Each mlbp As MultilevelBomPart In mlb.Parts
                                            Dim ColorTmp As String = GetInstructionValues(mlbp.Instructions("Color"))

                                            If Not (ColorTmp = "Unfinished" Or ColorTmp = "Primed Latex" Or ColorTmp = "") Then
                                                bolUnfinishedVL = True
                                            End If
                                        Next
                                    Next
                                End If

                                ' Per-part bundling instructions are written only for the plain
                                ' path. Radius, door, saddle, 2x2 and extension cases, and a door
                                ' sill-only answer, are routed to a parent master later instead.
                                If Not IsRadiusDirectSet And Not IsRadiusDoor And Not UseLooseSaddleLogc And Not Is2x2Product And Not IsCE_VLExtension And Not IsBayExtension And Not (IsDoor And QuestionValue1 = "Sill Only") Then
                                    Dim PartClassCode As String = GetInstructionValues(pt.Instructions("Part Class"))
                                    'we need to route this to Bundling if color equals unfinished, primed latex,  blank:
                                    If ((CM_color = "Unfinished" Or CM_color = "Primed Latex" Or CM_color = "") And PartClassCode = "Wood Part" Or PartClassCode <> "Wood Part") And Not bolUnfinishedVL Then
                                        AddNewPartInstruction(pt, "1206W - Bundling Parts List", IsPartPainted)
                                        AddNewPartInstruction(pt, "Return Department", "Bundling")
                                        AddNewAssembyInstruction(oAssembly, "Return Department", "Bundling")

                                        If CM_color = "Primed Latex" Then
                                            AddNewPartInstruction(pt, "1320W - Primed Latex Label", IsPartPainted)
                                        End If
                                    Else
                                        AddNewPartInstruction(pt, "1271W - Bundling Paint Parts List", IsPartPainted)
                                        AddNewAssembyInstruction(oAssembly, "Paint Releasing View", "2121W - Bundling Paint Release")
                                        AddNewPartInstruction(pt, "Return Department", "Paint Bundling")
                                        AddNewAssembyInstruction(oAssembly, "Return Department", "Paint Bundling")
                                    End If
                                End If

                                'reading my code: WHAT WAS I THINKING! 
                                'if there is a label field and CONTAINER LABEL and LOOSE/RETURN/SHIPPING/ROUTINGS because the code gets overwritten inthe NEW label routine

                                If Not pt.Instructions("1097W - MTO Finished Parts Label") Is Nothing _
                                    And Not IsRadiusDirectSet And Not IsRadiusDoor And Not UseLooseMidRailInsideSillLogic _
                                    And Not IsCE_VLExtension And Not IsBayExtension _
                                    AndAlso (Not pt.Instructions("1097W - MTO Finished Parts Label").Value = "Miter Saw" _
                                    And Not pt.Instructions("1097W - MTO Finished Parts Label").Value = "Bundling-Pass Through" _
                                    And Not pt.Instructions("1097W - MTO Finished Parts Label").Value = "Bead Cutting-Bundling") Then
                                    pt.Instructions("1097W - MTO Finished Parts Label").Value = "Bundling"
                                End If

                                'HANDLES THE MTO PROPERTY
                                'MAKE SURE UNIT HAS NOT BEEN ACTIVATED AND SENT TO MTO MISTAKENLY DUE TO A MAKE 2: 1132W
                                If Not oAssembly.Instructions("Destination") Is Nothing And Not IsRadiusDirectSet And Not UseLooseMidRailInsideSillLogic And Not IsRadiusDoor And Not IsCE_VLExtension And Not IsBayExtension And Not IsPanelInsert Then
                                    Dim RouteON As String = "Bundling"

                                    ' A field mull wood/metal part headed for MTO, or any
                                    ' pass-through destination, becomes pass-through. If the part
                                    ' has both MTO instructions, its kitting list and the
                                    ' assembly's MTO kitting route are removed, and
                                    ' IsFieldMullSteel then shields the part's return department
                                    ' from the later Bundling reset.
                                    If (QuestionValue.StartsWith("Field Mull Wood/Metal") And oAssembly.Instructions("Destination").Value.StartsWith("MTO")) _
                                        Or oAssembly.Instructions("Destination").Value = "Bundling-Pass Through" Then
                                        RouteON = "Bundling-Pass Through"
                                        If Not pt.Instructions("1097W - MTO Finished Parts Label") Is Nothing And Not pt.Instructions("1107W - MTO Kitting Parts List") Is Nothing Then
                                            pt.Instructions("1097W - MTO Finished Parts Label").Value = RouteON
                                            DeleteInstructionFromPart(pt, pt.Instructions("1107W - MTO Kitting Parts List"))
                                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor MTO Kitting") Then DeleteRoutingFromAssembly(oAssembly, "Bradedor MTO Kitting")
                                            IsFieldMullSteel = True
                                        End If
                                    End If

                                    If Not pt.Instructions("1097W - MTO Finished Parts Label") Is Nothing Then
                                        'CHANGE THE MTO ASSEMBLY AND PART INSTRUCTION LABEL
                                        If pt.Instructions("1097W - MTO Finished Parts Label").Value = "Bead Cutting-Bundling" Then
                                            RouteON = "Bead Cutting-Bundling"
                                        End If
                                    End If
                                    oAssembly.Instructions("Destination").Value = RouteON

                                    ' When field mull wood/metal meets a paint route, RouteON is
                                    ' left as it already is. Otherwise a paint route gives "Paint
                                    ' Bundling", or "Bundling" when the part has a primed latex
                                    ' label, and a miter saw route prefixes it. For example, paint
                                    ' plus miter saw gives "Miter Saw-Paint Bundling" and sets
                                    ' Destination to "Miter Saw".
                                    If QuestionValue.Contains("Field Mull Wood/Metal") And (BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint")) Then
                                        'do not add return department for paint Bundling to businessview INC-934
                                    Else
                                        If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint") Then
                                            RouteON = "Paint Bundling"
                                            If Not pt.Instructions("1320W - Primed Latex Label") Is Nothing Then RouteON = "Bundling"
                                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Miter Saw") Then
                                                RouteON = "Miter Saw-" & RouteON
                                                oAssembly.Instructions("Destination").Value = "Miter Saw"
                                            End If
                                        ElseIf BOM_CheckRouteCodeExist(oAssembly, "Bradedor Miter Saw") Then
                                            RouteON = "Miter Saw"
                                            oAssembly.Instructions("Destination").Value = "Miter Saw"
                                        End If
                                    End If
                                    AddNewAssembyInstruction(oAssembly, "Return Department", RouteON)

                                    ' An existing Return Department is overwritten rather than
                                    ' duplicated. One is only added when the part has none.
                                    If Not pt.Instructions("Return Department") Is Nothing Then
                                        pt.Instructions("Return Department").Value = RouteON
                                    Else
                                        AddNewPartInstruction(pt, "Return Department", RouteON)
                                    End If
                                End If

                                '----------------------------------------------------------------------------------------------------
                                '2009 BOM RE-WRITE...BELOW
                                '----------------------------------------------------------------------------------------------------
                                'ONLY AND HERE! SET THE LABEL FOR "LOOSE" AND "NOT LOOSE" PARTS 

                                'find out which loose parts list we are assigning it to

                                Dim LoosePartsListName As String = "1207W"
                                If Not mainProduct Is Nothing Then
                                    'this is the main path of logic as to how we are going to route the loose parts into the warehouse
                                    Dim ShipOrder As String = GetInstructionValues(mainProduct.Instructions("Loose"))

                                    ' A door glazing-bead component kit flagged as a radius direct
                                    ' set is always treated as ship-loose, whatever the main
                                    ' product's Loose instruction says.
                                    If IsDoor And IsRadiusDirectSet And QuestionValue1 = "Component Part Kit" And QuestionValue2.Contains("Glazing Bead") Then ShipOrder = "Ship Loose Assembly"

                                    Select Case ShipOrder
                                        Case Is = "Ship Loose", "Ship Loose Assembly"
                                            LoosePartsListName = "1207W"
                                        Case Is = "Order Loose", "Order Loose Assembly"
                                            LoosePartsListName = "1208W"
                                    End Select

                                    ' Only plain bundling cases set the main product's releasing
                                    ' view and shipping label, with the precedence IsForgent
                                    ' first, then a 2121W paint release (outside field mull
                                    ' wood/metal), then plain bundling.
                                    If IsRadiusDirectSet = False And IsRadiusDoor = False And UseLooseMidRailInsideSillLogic = False And UseLooseSaddleLogc = False And Is2x2Product = False And UseLooseMidRailInsideSillLogic = False And IsCE_VLExtension = False And IsBayExtension = False Then
                                        If IsForgent = True Then
                                            AddNewAssembyInstruction(mainProduct, "Releasing View", "2152W - Bundling Forgent Complementary")
                                            AddNewAssembyInstruction(mainProduct, "1016W - Shipping Label", "2152W - Bundling")
                                        ElseIf GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not QuestionValue.Contains("Field Mull Wood/Metal") Then
                                            AddNewAssembyInstruction(mainProduct, "Releasing View", "2123W - Bundling Paint")
                                            AddNewAssembyInstruction(mainProduct, "1016W - Shipping Label", "2123W - Bundling Paint")
                                        Else
                                            AddNewAssembyInstruction(mainProduct, "Releasing View", "2091W - Bundling")
                                            AddNewAssembyInstruction(mainProduct, "1016W - Shipping Label", "2091W - Bundling")
                                        End If
                                        ' The same precedence is copied onto every BOM in Common
                                        ' that already has a Releasing View, and onto the parent.
                                        ' In the fallback case, the kit parent keeps its existing
                                        ' view.
                                        If Not (IsDoor And QuestionValue1 = "Sill Only") Then
                                            For Each mbc As MultilevelBom In Common.MultiLevelBOM
                                                If Not mbc.Instructions("Releasing View") Is Nothing Then 'if forgent iondoos,set all of them too.
                                                    If IsForgent = True Then
                                                        mbc.Instructions("Releasing View").Value = "2152W - Bundling Forgent Complementary"
                                                    ElseIf GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not QuestionValue.Contains("Field Mull Wood/Metal") Then
                                                        mbc.Instructions("Releasing View").Value = "2123W - Bundling Paint"
                                                    Else
                                                        mbc.Instructions("Releasing View").Value = "2091W - Bundling"
                                                    End If
                                                End If
                                            Next

                                            If Not ParentBomForComponentPart.Instructions("Releasing View") Is Nothing Then 'if forgent iondoos,set all of them too.
                                                If IsForgent = True Then
                                                    ParentBomForComponentPart.Instructions("Releasing View").Value = "2152W - Bundling Forgent Complementary"
                                                ElseIf GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not QuestionValue.Contains("Field Mull Wood/Metal") Then
                                                    ParentBomForComponentPart.Instructions("Releasing View").Value = "2123W - Bundling Paint"
                                                ElseIf Not (IsEvoOperatorKit And ParentBomForComponentPart.Name = "Evo Operator Kit") Then
                                                    ParentBomForComponentPart.Instructions("Releasing View").Value = "2091W - Bundling"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                'this is what determines the loose label if it is ship complete or ship loose.
                                '-----------------------ship loose section--------------------------------------------------------------------
                                If LoosePartsListName = "1207W" Then

                                    Dim LoosePartingDescription As String = ""
                                    'now change the description for sorting in the loose parts list.
                                    If pt.Description.Contains("Extension Jamb") Then
                                        LoosePartingDescription = "10 - Extension Jambs"
                                    ElseIf pt.Description.Contains("Interior Mull") Then
                                        LoosePartingDescription = "20 - Interior Mull"
                                    ElseIf pt.Description.Contains("Exterior") And pt.Description.Contains("Mull") Then
                                        LoosePartingDescription = "30 - Exterior Mull"
                                    ElseIf pt.Description.Contains("Exterior Casing") Then
                                        LoosePartingDescription = "40 - Exterior Casing"
                                    ElseIf pt.Description.Contains("Drip Cap") Then
                                        LoosePartingDescription = "50 - Drip Cap"
                                    Else
                                        'if Item is not in the list above, do not sort the item
                                        LoosePartingDescription = "90 - " & pt.Description
                                    End If

                                    AddNewPartInstruction(pt, "1207W - Ship Loose Parts List", LoosePartingDescription)
                                Else
                                    ' The order-loose list uses the description as it stands at
                                    ' this point, before the color and finish appends below.
                                    AddNewPartInstruction(pt, "1208W - Order Loose Parts List", pt.Description)
                                End If

                                ' These appends run after the loose-list instruction was written,
                                ' so the list keeps the shorter text. A finish already contained
                                ' in the color text is dropped, so for example "Painted White"
                                ' with finish "Painted" is not repeated.
                                If GetInstructionValues(pt.Instructions("Part Not Visible")) <> "True" Then
                                    Dim x_color As String = GetInstructionValues(pt.Instructions("Color"))
                                    Dim x_colorCustom As String = GetInstructionValues(pt.Instructions("Custom Interior Color"))
                                    Dim x_finish As String = GetInstructionValues(pt.Instructions("Finish Type"))
                                    If x_color.Contains(x_finish) Then x_finish = ""
                                    If CM_Species.Length > 0 And Not pt.Description.Contains(CM_Species) Then pt.Description = pt.Description & " " & CM_Species
                                    If x_color.Length > 0 And Not pt.Description.Contains(x_color) Then pt.Description = pt.Description & " " & x_color
                                    If x_colorCustom.Length > 0 And Not pt.Description.Contains(x_colorCustom) Then pt.Description = pt.Description & " " & x_colorCustom
                                    If x_finish.Length > 0 And Not pt.Description.Contains(x_finish) Then pt.Description = pt.Description & " " & x_finish
                                End If

                                'MOVE THEM INTO BUNDLING
                                If Not pt.Instructions("Return Department") Is Nothing And Not IsRadiusDirectSet And Not IsRadiusDoor AndAlso Not pt.Instructions("Return Department").Value = "Paint Bundling" _
                                    And Not IsCE_VLExtension And Not IsBayExtension And Not IsFieldMullSteel Then
                                    pt.Instructions("Return Department").Value = "Bundling"
                                End If

                                'PAINT HANDLING
                                'if the part has a paint request and the assembly is not routed to paint yet, then add the paint shop
                                If Not pt.Instructions("1125W - Paint Request Label") Is Nothing AndAlso Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Then
                                    Dim PaintRouting As ArrayList = oAssembly.Routing

                                    BOM_AddRouteCodes(PaintRouting, "Bradedor Paint Shop", 104, 0, 0)
                                    AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                                    If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint") Then
                                        DeleteRoutingFromAssembly(oAssembly, "Bradedor VistaLuxe Paint")

                                        DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions("Leadtime Bradedor VistaLuxe Paint"))
                                        DeleteInstructionFromPart(pt, pt.Instructions("1257W - VistaLuxe Paint Parts List"))
                                    End If
                                End If

                                'set some sharepoint instructions here
                                LookupSharepointValue_BundlingWoodPartMachines(oMainCommon, pt)

                            Else   'load parts on the packaging List in the Box 1131W
                                ' Parts that fail the machine test go onto the container and loose
                                ' hardware lists, and the assembly's size and length answers are
                                ' copied onto each part.
                                AddNewPartInstruction(pt, "1131W - Container Parts List", pt.Description)
                                AddNewPartInstruction(pt, "1130W - Loose Hardware Parts List", pt.Description)

                                Dim strSize As String = GetInstructionValues(oAssembly.Instructions("Size"))
                                If Not strSize Is Nothing Then AddNewPartInstruction(pt, "Size", strSize)

                                Dim PartLengthInInches As String = GetInstructionValues(oAssembly.Instructions("Specify Part Length (In Inches)"))
                                If Not oAssembly.Instructions("Specify Part Length (In Inches)") Is Nothing Then
                                    AddNewPartInstruction(pt, "Specify Part Length (In Inches)", PartLengthInInches)
                                    Dim CompParUnitOfMeasure As String = GetInstructionValues(oAssembly.Instructions("Component Part Unit of Measure"))

                                    ' For lineal-feet components the part quantity becomes inches
                                    ' divided by 12; for example, "30" inches gives a value of
                                    ' 2.5.
                                    If CompParUnitOfMeasure = "LF - LINEAL FEET" Then
                                        pt.Value = CType(PartLengthInInches, Double) / 12
                                    End If

                                End If

                                Dim PartLengthInFeet As String = GetInstructionValues(oAssembly.Instructions("Specify Part Length (In Feet)"))
                                If Not oAssembly.Instructions("Specify Part Length (In Feet)") Is Nothing Then AddNewPartInstruction(pt, "Specify Part Length (In Feet)", PartLengthInFeet)

                                ' A size of "Specify in Inches" with no inch answer falls back to
                                ' the generic Specify Part Length answer, with the same
                                ' lineal-feet conversion. For "Lineal Feet" the fallback value is
                                ' copied but pt.Value is not recalculated.
                                If PartLengthInInches = "" AndAlso strSize.Contains("Specify in Inches") Then
                                    PartLengthInInches = GetInstructionValues(oAssembly.Instructions("Specify Part Length"))
                                    If Not oAssembly.Instructions("Specify Part Length") Is Nothing Then
                                        AddNewPartInstruction(pt, "Specify Part Length", PartLengthInInches)
                                        Dim CompParUnitOfMeasure As String = GetInstructionValues(oAssembly.Instructions("Component Part Unit of Measure"))

                                        If CompParUnitOfMeasure = "LF - LINEAL FEET" Then
                                            pt.Value = CType(PartLengthInInches, Double) / 12
                                        End If

                                    End If
                                End If

                                If PartLengthInFeet = "" AndAlso strSize = "Lineal Feet" Then
                                    PartLengthInFeet = GetInstructionValues(oAssembly.Instructions("Specify Part Length"))
                                    If Not oAssembly.Instructions("Specify Part Length") Is Nothing Then AddNewPartInstruction(pt, "Specify Part Length", PartLengthInFeet)
                                End If

                            End If


                        End If

                    Next

                    ' Routing is only rebuilt when some part passed the filter. newRouting is
                    ' seeded from the routing as it stands after the part loop, so a paint shop
                    ' route added there is included.
                    If UseAL = True Then

                        Dim oldRouting As ArrayList = oAssembly.Routing
                        Dim newRouting As New ArrayList

                        For Each wks As Workstation In oAssembly.Routing
                            Dim mySeqValue As Integer = GetScheduleSequenceNumberForRouteCodeID(wks.ID)
                            'run thru the routing logic and piss all the assembly lines for stile/rail and glass and just allow the
                            'mullions, kd framing and overheads to be
                            'add all except the perpetual ones
                            If Not mySeqValue = 90 AndAlso Not wks.Name = "Bradedor VistaLuxe Door Sills" Then
                                newRouting.Add(wks)
                            ElseIf UseLooseMidRailInsideSillLogic And wks.Name = "Bradedor VistaLuxe Door Sills" Then
                                newRouting.Add(wks)
                            ElseIf IsStandAloneAlumExt And wks.Name = "Bradedor MultiSlide Door" Then
                                newRouting.Add(wks)
                            ElseIf IsDoor And QuestionValue1 = "Sill Only" Then
                                newRouting.Add(wks)
                            End If
                        Next

                        ' With no machine part, the assembly is packaged: it gets a container
                        ' label, and the packaging route is added only when it is missing and no
                        ' radius flag is set.
                        If Not FoundMachine Then
                            AddNewAssembyInstruction(oAssembly, "1072K - Container Label", oAssembly.Name)
                            'HERE IS WHERE WE PLACE THE ROUTINGS THAT WE WANTTO KEEP THE PARTS ON NOT DEPEND UPON GOING TO BOM EDITOR AND ADDING IT MANUALLY
                            If Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Components Packaging") And Not IsRadiusDirectSet And Not IsRadiusDoor Then
                                'if vinyl is ever going loose in the future add 1196W
                                If Common.CategoryCode = "Vinyl Parts" AndAlso Common.Windows.Count > 0 Then
                                    oAssembly.Routing = newRouting
                                    Dim scriptParams(1) As Object

                                    scriptParams(0) = Common.Windows(0)
                                    scriptParams(1) = oAssembly
                                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "Add_1196W_VinylFabricationPartsList", scriptParams)
                                    newRouting = oAssembly.Routing
                                End If

                                ' The components packaging lead time is 11 when the assembly
                                ' already has a displays route and 1 otherwise; the 1-day value is
                                ' also pushed to all subassemblies. Paint/stain products take the
                                ' paint packaging route with lead time 1 instead.
                                If Not standAlone_PaintOrStain Then
                                    BOM_AddRouteCodes(newRouting, "Bradedor Components Packaging", 79, 0, 0)

                                    If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Displays") Then
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Components Packaging", 11)
                                    Else
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Components Packaging", 1)
                                        AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Leadtime Bradedor Components Packaging"))
                                    End If

                                Else
                                    BOM_AddRouteCodes(newRouting, "Bradedor Paint Packaging", 167, 0, 0)
                                    AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Paint Packaging", 1)
                                End If

                                AddNewAssembyInstruction(oAssembly, "Releasing View", "2070W - Packaging")

                                'check for a display unit
                                If Common.MultiLevelBOM.Count > 0 Then
                                    Dim DisplayUnit As String = GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Display Unit"))
                                    ' Not and And bind tighter than Or, so a display unit answer
                                    ' other than "No" or blank, or a last-window ProductType of
                                    ' "Yes", adds the displays route once. It also sets the
                                    ' display label and releasing view, and a lead time of 11 on
                                    ' the parent and each of its children.
                                    If (Not DisplayUnit = "No" And Not DisplayUnit = "" Or ProductType = "Yes") AndAlso Not BOM_CheckRouteCodeExist(newRouting, "Bradedor Displays") Then
                                        BOM_AddRouteCodes(newRouting, "Bradedor Displays", 146, 0, 0)
                                        AddNewAssembyInstruction(Common.MultiLevelBOM(0), "1232K - Display Shipping Label", "Loose Component Part")

                                        AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2001W - Bradedor Displays")
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Components Packaging", 11)

                                        For Each bc As MultilevelBom In ParentBomForComponentPart
                                            AddNewAssembyInstruction(bc, "Leadtime Bradedor Components Packaging", 11)
                                        Next
                                    End If

                                    ' Packaging becomes the releasing view of the main product and
                                    ' of every Common BOM that has one, except where a view is
                                    ' already the displays view.
                                    If Not GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Releasing View")) = "2001W - Bradedor Displays" Then
                                        AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2070W - Packaging")
                                    End If

                                    For Each bc As MultilevelBom In Common.MultiLevelBOM
                                        If Not bc.Instructions("Releasing View") Is Nothing Then
                                            If Not bc.Instructions("Releasing View").Value = "2001W - Bradedor Displays" Then
                                                bc.Instructions("Releasing View").Value = "2070W - Packaging"
                                            End If
                                        End If
                                    Next

                                    ' For loose parts the first window's top BOM also gets the
                                    ' packaging view, but only if it is named "Unit" and its view
                                    ' is not the displays one.
                                    If IsLoosePart AndAlso Not Common Is Nothing AndAlso Not Common.Windows Is Nothing AndAlso Common.Windows.Count > 0 AndAlso Common.Windows(0).MultiLevelBOM.Count > 0 Then
                                        If Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                                            If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Releasing View") Is Nothing Then
                                                If Not Common.Windows(0).MultiLevelBOM(0).Instructions("Releasing View").Value = "2001W - Bradedor Displays" Then
                                                    Common.Windows(0).MultiLevelBOM(0).Instructions("Releasing View").Value = "2070W - Packaging"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' Perpetual parts move to the Bradedor Packaging location W25. The
                                ' two location instructions change only where they are present,
                                ' but WarehouseLocation is always set.
                                For Each pt As MultilevelBomPart In oAssembly.Parts
                                    If GetInstructionValues(pt.Instructions("Perpetual")) = "Yes" Then
                                        Dim x_locName As String = ""
                                        Dim x_loc As String = ""
                                        x_locName = "Bradedor Packaging"
                                        x_loc = "W25"

                                        If Not pt.Instructions("Warehouse Location Name") Is Nothing Then pt.Instructions("Warehouse Location Name").Value = x_locName
                                        If Not pt.Instructions("Warehouse Location Code") Is Nothing Then pt.Instructions("Warehouse Location Code").Value = x_loc
                                        pt.WarehouseLocation = x_loc
                                    End If
                                Next
                            End If

                        ElseIf FoundMachine = True AndAlso Not BOM_CheckRouteCodeExist(oAssembly, "Bradedor Bundling") Then 'CHECK TO SEE IF THERE IS ALREADY A Bradedor Bundling

                            'if it's not painted and it's not a round cut part
                            If Not IsRadiusDirectSet And Not IsRadiusDoor And Not UseLooseSaddleLogc And Not Is2x2Product And Not IsCE_VLExtension And Not IsBayExtension Then
                                ' When the first main window passes CC_IsVivante, a different
                                ' master route (132) with a one-day lead time replaces bundling.
                                ' Otherwise bundling is added with a one-day lead time and the
                                ' releasing view follows the usual precedence.
                                If Not (oMainCommon.Windows.Count > 0 AndAlso CC_IsVivante(oMainCommon.Windows(0))) Then
                                    BOM_AddRouteCodes(newRouting, "Bradedor Bundling", 147, 0, 0)
                                    AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Bundling", 1)

                                    If Not (IsDoor And QuestionValue1 = "Sill Only") And Not UseLooseMidRailInsideSillLogic Then
                                        If IsForgent = True Then
                                            AddNewAssembyInstruction(oAssembly, "Releasing View", "2152W - Bundling Forgent Complementary")
                                        ElseIf GetInstructionValues(oAssembly.Instructions("Paint Releasing View")) = "2121W - Bundling Paint Release" And Not QuestionValue.Contains("Field Mull Wood/Metal") Then
                                            AddNewAssembyInstruction(oAssembly, "Releasing View", "2123W - Bundling Paint")
                                        Else
                                            AddNewAssembyInstruction(oAssembly, "Releasing View", "2091W - Bundling")
                                        End If
                                    End If
                                    Dim DisplayUnit As String = GetInstructionValues(Common.MultiLevelBOM(0).Instructions("Display Unit"))
                                    If (Not DisplayUnit = "No" And Not DisplayUnit = "" Or ProductType = "Yes") AndAlso Not BOM_CheckRouteCodeExist(newRouting, "Bradedor Displays") Then
                                        BOM_AddRouteCodes(newRouting, "Bradedor Displays", 146, 0, 0)
                                        AddNewAssembyInstruction(Common.MultiLevelBOM(0), "1232K - Display Shipping Label", "Loose Component Part")
                                        AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2001W - Bradedor Displays")
                                    End If

                                    'if paint is not already routed, then remove paint
                                    For Each pt As MultilevelBomPart In oAssembly.Parts
                                        Dim MyColor As String = GetInstructionValues(pt.Instructions("Color"))

                                        If GetInstructionValues(pt.Instructions("Color")) = "Primed Latex" Then
                                            If Not pt.Instructions("1125W - Paint Request Label") Is Nothing Then
                                                DeleteInstructionFromPart(pt, pt.Instructions("1125W - Paint Request Label"))
                                                DeleteRoutingFromAssembly(oAssembly, "Bradedor Paint Shop")
                                                Dim newRouting1 As New ArrayList
                                                For Each wks As Workstation In newRouting
                                                    Select Case wks.Name
                                                        Case "Bradedor Paint Shop"
                                                        Case Else
                                                            newRouting1.Add(wks)
                                                    End Select
                                                Next
                                                newRouting = newRouting1
                                            End If
                                        End If
                                    Next
                                Else
                                    BOM_AddRouteCodes(newRouting, "Fort Collins Master", 132, 0, 0)
                                    AddNewAssembyInstruction(oAssembly, "Leadtime Fort Collins Master", 1)
                                End If

                            ElseIf Not UseLooseSaddleLogc And Not Is2x2Product And Not IsCE_VLExtension And Not IsBayExtension And Not UseLooseMidRailInsideSillLogic Then
                                If ParentBomForComponentPart Is Nothing Then
                                    'do nothing here
                                ElseIf IsRadiusDirectSet And Not BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Radius and Direct Set Master") Then
                                    Dim ArrOfWorkstations As ArrayList = ParentBomForComponentPart.Routing
                                    BOM_AddRouteCodes(ArrOfWorkstations, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                    Dim DaysOfLeadTime As Integer = 5

                                    For Each win As AWindow In oMainCommon.Windows
                                        For Each Bom As MultilevelBom In win.MultiLevelBOM
                                            If BOM_CheckRouteCodeExist(Bom, "Bradedor Radius and Direct Set Master") Then
                                                If Not Bom.Instructions("Leadtime Bradedor Radius and Direct Set Master") Is Nothing Then
                                                    If IsNumeric(Bom.Instructions("Leadtime Bradedor Radius and Direct Set Master").Value) Then
                                                        DaysOfLeadTime = Bom.Instructions("Leadtime Bradedor Radius and Direct Set Master").Value
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next

                                    ' An existing assembly lead time on the parent is renamed to
                                    ' the master name before the add, so the parent ends up with
                                    ' one master lead time instead of keeping the old assembly
                                    ' entry.
                                    If Not ParentBomForComponentPart.Instructions("Leadtime Bradedor Radius and Direct Set Assembly") Is Nothing Then
                                        ParentBomForComponentPart.Instructions("Leadtime Bradedor Radius and Direct Set Assembly").Name = "Leadtime Bradedor Radius and Direct Set Master"
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Radius and Direct Set Master", DaysOfLeadTime)
                                    Else
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Radius and Direct Set Master", DaysOfLeadTime)
                                    End If

                                    If BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Radius and Direct Set Sub Assembly") Then
                                        DeleteRoutingFromAssembly(ParentBomForComponentPart, "Bradedor Radius and Direct Set Sub Assembly")
                                    End If

                                    'if corner brace go to filler also
                                    If (QuestionValue = "Corner Post Kit" Or QuestionValue = "Corner Glazing Kit") AndAlso BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Radius and Direct Set Assembly") And BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Radius and Direct Set Master") Then
                                        DeleteRoutingFromAssembly(ParentBomForComponentPart, "Bradedor Radius and Direct Set Master")
                                    End If

                                    ' The radius releasing view is set on the parent and copied to
                                    ' all its subassemblies, so every level releases from the same
                                    ' view.
                                    AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2066W - Radius and Direct Sets")
                                    AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Releasing View"))

                                ElseIf IsRadiusDoor And Not BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Radius Door Master") Then

                                    Dim ArrOfWorkstations As ArrayList = ParentBomForComponentPart.Routing
                                    BOM_AddRouteCodes(ArrOfWorkstations, "Bradedor Radius Door Master", 168, 0, 0)

                                    If Not ParentBomForComponentPart.Instructions("Leadtime Bradedor Radius Door Assembly") Is Nothing Then
                                        ParentBomForComponentPart.Instructions("Leadtime Bradedor Radius Door Assembly").Name = "Leadtime Bradedor Radius Door Master"
                                    Else
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Radius Door Master", 4)
                                    End If

                                    If BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Radius Door Sub Assembly") Then
                                        DeleteRoutingFromAssembly(ParentBomForComponentPart, "Bradedor Radius Door Sub Assembly")
                                    End If

                                    AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2103W - Bradedor Radius Doors")
                                    AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Releasing View"))
                                End If

                            ElseIf UseLooseSaddleLogc Or Is2x2Product Or UseLooseMidRailInsideSillLogic Then
                                If ParentBomForComponentPart Is Nothing Then
                                    'do nothing here
                                ElseIf BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Door Assembly") _
                                    Or BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Door Sills") Then
                                    If Not BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor VistaLuxe Door Master") Then
                                        Dim ArrOfWorkstations As ArrayList = ParentBomForComponentPart.Routing
                                        BOM_AddRouteCodes(ArrOfWorkstations, "Bradedor VistaLuxe Door Master", 96, 0, 0)
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2096W - VistaLuxe Doors")
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor VistaLuxe Door Master", 2)
                                        AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Releasing View"))
                                    End If
                                ElseIf BOM_CheckRouteCodeExist(oAssembly, "Bradedor Swing Door Assembly") Or Is2x2Product Then
                                    If Not BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Swing Door Master") Then
                                        Dim ArrOfWorkstations As ArrayList = ParentBomForComponentPart.Routing
                                        BOM_AddRouteCodes(ArrOfWorkstations, "Bradedor Swing Door Master", 92, 0, 0)
                                        If IsForgent = True Then
                                            AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2145W - Bradedor Swing Door Forgent Complementary")
                                        Else
                                            AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2059W - Bradedor Swing Door")
                                        End If
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Swing Door Master", 2)
                                        AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Releasing View"))
                                    End If
                                End If
                            ElseIf IsCE_VLExtension Or IsBayExtension Then

                                If ParentBomForComponentPart Is Nothing Then
                                    'do nothing here
                                ElseIf BOM_CheckRouteCodeExist(oAssembly, "Bradedor Casement Assembly") Then
                                    If Not BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Casement Master") Then
                                        Dim ArrOfWorkstations As ArrayList = ParentBomForComponentPart.Routing
                                        BOM_AddRouteCodes(ArrOfWorkstations, "Bradedor Casement Master", 124, 0, 0)
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2079W - Bradedor Casements")
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Casement Master", 2)
                                        AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Releasing View"))
                                    End If
                                ElseIf BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Assembly") Then
                                    If Not BOM_CheckRouteCodeExist(ParentBomForComponentPart, "Bradedor Double Hung Master") Then
                                        Dim ArrOfWorkstations As ArrayList = ParentBomForComponentPart.Routing
                                        BOM_AddRouteCodes(ArrOfWorkstations, "Bradedor Double Hung Master", 126, 0, 0)
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Releasing View", "2077W - Bradedor Double Hung")
                                        AddNewAssembyInstruction(ParentBomForComponentPart, "Leadtime Bradedor Double Hung Master", 2)
                                        AddAssembyInstructionToAllSubassemblies(ParentBomForComponentPart, ParentBomForComponentPart.Instructions("Releasing View"))
                                    End If
                                End If
                            End If

                            ' Plain bundling assemblies get a container label named after the
                            ' assembly. Radius and extension cases instead set the main product's
                            ' releasing view to the radius or radius-door view.
                            If Not IsRadiusDirectSet And Not IsRadiusDoor And Not UseLooseSaddleLogc And Not Is2x2Product And Not IsCE_VLExtension And Not IsBayExtension Then
                                AddNewAssembyInstruction(oAssembly, "1072K - Container Label", oAssembly.Name)
                                'label for loose AL extrusions, jambs/mulls/trans/exterior mull. sashes/frame/grilles in 2010.1
                            ElseIf Not UseLooseSaddleLogc And Not Is2x2Product AndAlso Common.MultiLevelBOM.Count > 0 Then
                                If IsRadiusDirectSet Then
                                    AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2066W - Radius and Direct Sets")
                                ElseIf IsRadiusDoor Then
                                    AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2103W - Bradedor Radius Doors")
                                End If

                            End If
                        End If

                        ' The filtered routing is written back only when no radius, saddle, 2x2 or
                        ' extension flag is set. In those cases the assembly keeps its routing and
                        ' anything added to newRouting is dropped.
                        If Not IsRadiusDirectSet And Not IsRadiusDoor And Not UseLooseSaddleLogc And Not Is2x2Product And Not IsCE_VLExtension And Not IsBayExtension Then
                            'here is where the ship with product routing code go into the machine routings and not just packaging
                            oAssembly.Routing = newRouting
                            RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies2(Common, oAssembly)  'need to call after routings have been initially set.
                        End If

                    End If

            End Select

        End If

        ' The recursion runs on each child assembly yielded by oAssembly with the same two
        ' commons. It is reached only when none of the early exits above fired.
        For Each boms As MultilevelBom In oAssembly
            AddComponentPartPackagingScheduleAndRoutings2(oMainCommon, Common, boms)
        Next

    End Sub
#End Region
End Class

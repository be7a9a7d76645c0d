' Assigns manufacturing route codes and lead-time instructions to bill-of-materials assemblies,
' and gathers lineal parts for lookups. AddAssembiesToWorkCentersFromInstructions first finds a
' production line through library lookups. It then routes an assembly by which instructions it
' carries: a template with a primary moulder, a cutstock type, or neither. It writes lead-time
' instructions alongside the route codes it adds. GetNonExtrusionLinealPartInfo walks window and
' common-level BOMs, sorts parts into two lists using the CheckIf predicates, and passes each
' non-empty list to a lookup call; the predicates shown only read a part's instructions and change
' nothing.
Option Strict Off
Option Explicit On

Imports ZALDETIA.DataServices
Imports ZALDETIA.UserServices
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Imports ZALDETIA.WindowClassLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Reads instructions on oAssembly and oFinishedPart and adds route codes and lead-time
    ''' instructions to oAssembly. It can also rename the lead-time instruction, overwrite the
    ''' primary moulder value, and add part instructions to oFinishedPart. Routing is skipped
    ''' entirely when kitting is off for the window's series, or when a radius exterior door stile
    ''' or rail is flagged.
    ''' </summary>
    Private Sub AddAssembiesToWorkCentersFromInstructions(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oFinishedPart As MultilevelBomPart)

        Dim ProductLine As String = ""
        Dim HasKitting As Boolean = True
        ' Windows of the first series still get a production line computed but receive no routes.
        ' A full special PDL bars interior assembly on the other named series returns before
        ' anything is looked up or changed.
        If oWindow.SeriesName = "Vivante Windows and Doors" Then
            HasKitting = False
        ElseIf oAssembly.Name = "Full Special PDL Bars Interior" Then
            If oWindow.SeriesName = "Forgent Series" Then
                Exit Sub
            End If
        End If

        ' Set only for stiles and rails of radius-head exterior doors. When True it suppresses
        ' every routing branch below, because the test before routing requires it to be False.
        Dim MTOKittingHardwareOrGlassRadius As Boolean = False

        ' Common-level assemblies take their production line from the wrapping lookup using the
        ' common and the assembly. All others use the unit lookup keyed by the window and the
        ' "Unit" level.
        If BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) Then

            ProductLine = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Wrapping_Wood", New Object() {oWindow.ParentCommon, oAssembly})
        Else
            ProductLine = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Unit"})
            ' For this line the lookup is repeated with the "Bottom Sash" level when any of three
            ' assemblies is named "Sash - Bottom": the assembly itself, the one
            ' BOM_GetParentAssembly returns for it, or the one returned for that. Each ancestor is
            ' null-checked with AndAlso, so a missing ancestor simply fails its test.
            If ProductLine = "Radius and Direct Set Assembly" Then
                Dim GrandParentAssembly As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
                Dim GreatGrandParent As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, GrandParentAssembly)
                If (GrandParentAssembly IsNot Nothing AndAlso GrandParentAssembly.Name = "Sash - Bottom") Or oAssembly.Name = "Sash - Bottom" Or (GreatGrandParent IsNot Nothing AndAlso GreatGrandParent.Name = "Sash - Bottom") Then
                    ProductLine = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", New Object() {oWindow, "Bottom Sash"})
                End If
            ElseIf ProductLine = "Radius Door Assembly" Then
                ' And evaluates both helpers. Stiles and rails are matched by substring, so any
                ' name containing "Stile" or "Rail" qualifies; the instruction marks the finished
                ' part and the flag keeps the assembly out of routing.
                If CC_IsRadiusHead(oWindow) And CC_IsExteriorDoor(oWindow) Then
                    If oAssembly.Name.Contains("Stile") = True Or oAssembly.Name.Contains("Rail") = True Then
                        MTOKittingHardwareOrGlassRadius = True
                        AddNewPartInstruction(oFinishedPart, "Radius Door Sash", "Do not route through wood parts")
                    End If
                End If
            End If
        End If

        If HasKitting = True And MTOKittingHardwareOrGlassRadius = False Then
            ' Route codes are added to the list returned by oAssembly.Routing. Three exclusive
            ' branches follow: a template name, otherwise a cutstock type, otherwise a default
            ' wood-parts routing. An assembly with a template name but no primary moulder gets
            ' nothing.
            Dim RouteCodes As ArrayList = oAssembly.Routing
            If oAssembly.Instructions("Template Name") IsNot Nothing Then

                If oAssembly.Instructions("Primary Moulder") IsNot Nothing Then
                    Dim moulder As String = oAssembly.Instructions("Primary Moulder").Value
                    Dim spase As String = "0"
                    Dim cutLength As Integer = 0
                    ' A moulder value may carry a number in parentheses. For example, "Moulder 3
                    ' (120)" splits into "Moulder 3 " and "120)"; trimming and dropping the
                    ' closing parenthesis give moulder "Moulder 3" and spase "120", so cutLength
                    ' becomes 120. Text after a second "(" is ignored, and a non-numeric inner
                    ' value leaves cutLength at 0.
                    If moulder.Contains("(") = True And moulder.Length > 3 Then
                        Dim dirSpot As String()
                        dirSpot = Split(moulder, "(")
                        moulder = Trim(dirSpot(0))
                        spase = Trim(dirSpot(1))
                        If moulder.EndsWith(" ") = True Then
                            moulder = moulder.Remove(moulder.Length - 1, 1)
                        End If
                        If spase.EndsWith(")") Then
                            spase = spase.Remove(spase.Length - 1, 1)
                        End If
                        If IsNumeric(spase) = True Then
                            cutLength = CInt(spase)
                        End If
                    End If
                    Dim IsLinearFoam As Boolean = False
                    Dim profile As String = GetInstructionValues(oFinishedPart.Instructions("Profile"))
                    If profile = "1308" Then
                        IsLinearFoam = True
                    End If

                    ' The moulder mapping applies when the spread-mull list is absent and either
                    ' the S2S label is absent or the moulder is the sash-specials value. Otherwise
                    ' the S2S label takes precedence over the spread-mull list when both are
                    ' present.
                    If (moulder = "KK Sash Specials" Or oFinishedPart.Instructions("1167W - Make to Order S2S Part Label") Is Nothing) And oFinishedPart.Instructions("1069W - Spread Mull Ladders Part List") Is Nothing Then
                        Dim RouteCode As String = ""
                        Dim RouteInstanceCode As Integer = 0
                        RouteCode = moulder
                        ' Each listed moulder keeps its own name as the route code, paired with
                        ' its instance number. "Weinig 6" and "Weinig 2" share 58, the
                        ' sash-specials value is renamed to the wood-panels route, and any
                        ' unlisted moulder, including an empty one, falls to the master wood parts
                        ' route with 48.
                        Select Case moulder

                            Case "Moulder 1"
                                RouteInstanceCode = 50
                            Case "Moulder 2"
                                RouteInstanceCode = 153
                            Case "Moulder 3"
                                RouteInstanceCode = 52
                            Case "Moulder 4"
                                RouteInstanceCode = 53
                            Case "Moulder 7"
                                RouteInstanceCode = 54
                            Case "Moulder 8"
                                RouteInstanceCode = 55
                            Case "Moulder 9"
                                RouteInstanceCode = 56
                            Case "Weinig 1"
                                RouteInstanceCode = 57
                            Case "Weinig 6", "Weinig 2"
                                RouteInstanceCode = 58
                            Case "Weinig 4"
                                RouteInstanceCode = 59
                            Case "Weinig 5"
                                RouteInstanceCode = 149
                            Case "KK Sash Specials"
                                RouteCode = "Bradedor Wood Panels"
                                RouteInstanceCode = 150
                            Case "CNC Router"
                                RouteInstanceCode = 83
                            Case "Bradedor Radius Extension Jambs"
                                RouteInstanceCode = 171
                            Case "Bradedor CNC 1"
                                RouteInstanceCode = 190
                            Case "Bradedor CNC 2"
                                RouteInstanceCode = 191
                            Case "Bradedor CNC 3"
                                RouteInstanceCode = 192
                            Case "Bradedor CNC 4"
                                RouteInstanceCode = 193
                            Case Else
                                RouteCode = "Bradedor Master Wood Parts"
                                RouteInstanceCode = 48
                        End Select

                        BOM_AddRouteCodes(RouteCodes, RouteCode, RouteInstanceCode, 0, 0)
                    Else
                        If oFinishedPart.Instructions("1167W - Make to Order S2S Part Label") IsNot Nothing Then
                            BOM_AddRouteCodes(RouteCodes, "Bradedor S2S", 152, 0, 0)
                            If oAssembly.Instructions("Primary Moulder") IsNot Nothing Then
                                ' Overwriting the Primary Moulder instruction does not change the
                                ' local moulder, so the lead-time name built below still uses the
                                ' value parsed above.
                                oAssembly.Instructions("Primary Moulder").Value = "Weinig 5"
                            End If
                        ElseIf oFinishedPart.Instructions("1069W - Spread Mull Ladders Part List") IsNot Nothing Then
                            BOM_AddRouteCodes(RouteCodes, "Bradedor Architectural", 160, 0, 0)
                            If oAssembly.Instructions("Primary Moulder") IsNot Nothing Then
                                oAssembly.Instructions("Primary Moulder").Value = "Architectural"
                            End If
                        End If
                    End If

                    ' For example, moulder "Moulder 3" gives "Leadtime Moulder 3". An unlisted
                    ' moulder still names its own lead time even though it was routed to master
                    ' wood parts.
                    Dim LeadTimeString As String = "Leadtime " & moulder
                    If moulder = "KK Sash Specials" Then
                        LeadTimeString = "Leadtime Bradedor Wood Panels"
                    End If
                    Dim LeadTime As Integer = 3

                    ' An existing generic Lead Time instruction is renamed to the moulder-specific
                    ' name and then read back under that new name; a non-numeric value keeps the
                    ' default of 3. Without one, a new instruction is added with 3.
                    If oAssembly.Instructions("Lead Time") IsNot Nothing Then
                        oAssembly.Instructions("Lead Time").Name = LeadTimeString
                        If IsNumeric(oAssembly.Instructions(LeadTimeString).Value) = True Then
                            LeadTime = CInt(oAssembly.Instructions(LeadTimeString).Value)
                        End If
                    Else
                        AddNewAssembyInstruction(oAssembly, LeadTimeString, LeadTime)
                    End If
                    ' The master wood parts lead time reuses the moulder lead time just found. It
                    ' is added only when absent and only for finished parts with no Radius
                    ' instruction; no master wood parts route code is added here.
                    If oAssembly.Instructions("Leadtime Bradedor Master Wood Parts") Is Nothing Then

                        If oFinishedPart.Instructions("Radius") Is Nothing Then
                            AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Master Wood Parts", LeadTime)
                        End If
                    End If


                    ' An assembly already carrying the kitting lead time gets no further kitting
                    ' route or part-list instruction from this branch.
                    If oAssembly.Instructions("Leadtime Bradedor MTO Kitting") Is Nothing Then

                        If oFinishedPart.Instructions("Radius") Is Nothing Then
                            Dim Kitting As Boolean = False
                            ' PDL bar templates are kitted only on the double-hung and sliding
                            ' lines; this flag is one of three ways into kitting below.
                            If oAssembly.Instructions("Template Name").Value.Contains("PDL Bar") = True Then
                                Select Case ProductLine

                                    Case "Double Hung Assembly", "Sliding Window Assembly"
                                        Kitting = True

                                End Select
                            End If

                            ' Radius lines never get kitting here. Otherwise kitting applies to
                            ' any template that is not a PDL bar, to any template on the named
                            ' series unless CC_IsComplementaryProducts is true, or to PDL bars
                            ' flagged above.
                            If ProductLine <> "Radius and Direct Set Assembly" And ProductLine <> "Radius Door Assembly" Then
                                If oAssembly.Instructions("Template Name").Value.Contains("PDL Bar") = False Or (oWindow.SeriesName = "VistaLuxe Collection" AndAlso Not CC_IsComplementaryProducts(oWindow)) Or Kitting = True Then
                                    'is there an insurance this part is build to order?

                                    BOM_AddRouteCodes(RouteCodes, "Bradedor MTO Kitting", 94, 0, 0)
                                    Dim KittingCode As Integer = 1
                                    ' The kitting lead time is 2 for product lines starting with
                                    ' that series prefix, and 1 for all others.
                                    If ProductLine.StartsWith("VistaLuxe") Then

                                        KittingCode = 2
                                    End If
                                    AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor MTO Kitting", KittingCode)
                                    If oFinishedPart.Instructions("Profile") IsNot Nothing Then
                                        Dim PartType As String = GetInstructionValues(oFinishedPart.Instructions("BOM_Template Part Type"))
                                        ' Built as profile plus part type, so "B100" and "Stile"
                                        ' give "B100 Stile". The blank profile replaces the
                                        ' profile when both the S2S schedule and blank profile
                                        ' instructions exist, and a fingerjoint process appends "
                                        ' Fingerjoints", giving "B100 Stile Fingerjoints".
                                        Dim MTOProfile As String = oFinishedPart.Instructions("Profile").Value & " " & PartType
                                        If oFinishedPart.Instructions("1166W - S2S Schedule") IsNot Nothing And oFinishedPart.Instructions("Blank Profile") IsNot Nothing Then
                                            'this part is manufactured with S2S base profile
                                            MTOProfile = oFinishedPart.Instructions("Blank Profile").Value & " " & PartType
                                        End If
                                        If GetInstructionValues(oFinishedPart.Instructions("Manufacturing Process")) = "F - Fingerjoint" Then
                                            MTOProfile = MTOProfile & " Fingerjoints"
                                        End If
                                        Dim PartCategory As String
                                        Dim GlazingBeadPart As Boolean = False
                                        ' And evaluates both sides, so the part-category question
                                        ' is read even for windows that are not stand-alone
                                        ' component parts. On the other path the component part
                                        ' type is tried first, and the replacement part type only
                                        ' when it comes back empty.
                                        If CC_IsStandAloneComponentPartsWoodPart(oWindow) And GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category", True, "") = "Glazing Bead" Then
                                            GlazingBeadPart = True
                                        Else
                                            PartCategory = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")
                                            If PartCategory = "" Then
                                                PartCategory = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
                                            End If
                                            If PartCategory = "Glazing Bead" Then
                                                GlazingBeadPart = True
                                            End If
                                        End If
                                        If GlazingBeadPart = False Then
                                            ' no kitting instruction is needed for glazing bead parts
                                            AddNewPartInstruction(oFinishedPart, "1107W - MTO Kitting Parts List", MTOProfile)
                                        Else
                                            ' The kitting route added above is removed again for
                                            ' glazing bead parts, but the kitting lead-time
                                            ' instruction added above stays on the assembly.
                                            DeleteRoutingFromAssembly(oAssembly, "Bradedor MTO Kitting")
                                        End If

                                    End If

                                End If
                            End If
                        End If
                    End If



                End If
            ElseIf oAssembly.Instructions("Cutstock Type") IsNot Nothing Then
                ' A cutstock assembly is routed to cutting only when no primary cutting line is
                ' set; with one, this method adds nothing.
                If oAssembly.Instructions("Primary Cutting Line") Is Nothing Then
                    If MTOKittingHardwareOrGlassRadius = False Then
                        BOM_AddRouteCodes(RouteCodes, "Cutting", 74, 0, 0)
                        If oAssembly.Instructions("Lead Time") IsNot Nothing Then
                            ' The cutting lead time is one more than the assembly lead time, for
                            ' example 4 gives 5. A non-numeric value adds no cutting lead time.
                            If IsNumeric(oAssembly.Instructions("Lead Time").Value) = True Then
                                AddNewAssembyInstruction(oAssembly, "Leadtime Cutting", CDbl(oAssembly.Instructions("Lead Time").Value) + 1)
                            End If
                        End If
                    End If
                End If

            Else
                ' Covers assemblies with neither a template name nor a cutstock type. Non-radius
                ' parts get master wood parts (48, lead 3) and kitting (94, lead 1), each only if
                ' its lead time is not already present; radius parts go to CNC 2 (191, lead 3)
                ' instead.
                If oFinishedPart.Instructions("Radius") Is Nothing Then
                    If oAssembly.Instructions("Leadtime Bradedor Master Wood Parts") Is Nothing Then
                        BOM_AddRouteCodes(RouteCodes, "Bradedor Master Wood Parts", 48, 0, 0)
                        AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Master Wood Parts", 3)
                    End If

                    If oAssembly.Instructions("Leadtime Bradedor MTO Kitting") Is Nothing Then
                        ' Names containing either bar type are kept out of kitting, matched by
                        ' substring.
                        If oAssembly.Name.Contains("Grille Bars") = False And oAssembly.Name.Contains("Wood Removable Bars") = False Then
                            BOM_AddRouteCodes(RouteCodes, "Bradedor MTO Kitting", 94, 0, 0)
                            AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor MTO Kitting", 1)
                        End If
                    End If
                Else
                    If oAssembly.Instructions("Leadtime Bradedor CNC 2") Is Nothing Then
                        BOM_AddRouteCodes(RouteCodes, "Bradedor CNC 2", 191, 0, 0)
                        AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor CNC 2", 3)
                    End If
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Collects parts from every window's BOM to three levels and from the common BOM to two
    ''' levels, then runs one lookup per non-empty list. Each part lands in at most one list: the
    ''' lineal weatherstrip test is tried first, so a part passing both tests goes only to
    ''' LinealPartList.
    ''' </summary>
    Private Sub GetNonExtrusionLinealPartInfo(ByVal Common As VSACommon)

        Dim LinealPartList As New MultilevelBomPartList
        Dim NonsPaintedPartList As MultilevelBomPartList = New MultilevelBomPartList
        Dim I As Integer = 0

        ' Starting at I, which is 0, the loop covers every window; an empty Windows collection
        ' skips straight to the common BOM.
        For WindowIndex As Integer = I To Common.Windows.Count - 1
            For Each oParentAssembly As MultilevelBom In Common.Windows(WindowIndex).MultiLevelBOM
                For Each oPart As MultilevelBomPart In oParentAssembly.Parts
                    If CheckIfLinealWeatherStripPart(oPart) = True Then
                        LinealPartList.Add(oPart)
                    ElseIf CheckIfNonPaintedPurchasedPartWithLength(oPart) = True Then
                        NonsPaintedPartList.Add(oPart)
                    End If
                    ' The anodized check runs only for parts directly on a window's top-level
                    ' assemblies, passing that assembly so its name can be tested.
                    CheckIfAnodizedCutLengthChangeNeeded(oPart, oParentAssembly)
                Next

                ' Iterating a MultilevelBom yields its child assemblies, while parts are reached
                ' separately through Parts.
                For Each oChildAssembly As MultilevelBom In oParentAssembly
                    For Each oChildPart As MultilevelBomPart In oChildAssembly.Parts
                        If CheckIfLinealWeatherStripPart(oChildPart) = True Then
                            LinealPartList.Add(oChildPart)
                        ElseIf CheckIfNonPaintedPurchasedPartWithLength(oChildPart) = True Then
                            NonsPaintedPartList.Add(oChildPart)
                        End If
                    Next

                    For Each oGrandChildAssembly As MultilevelBom In oChildAssembly
                        For Each oGrandChildPart As MultilevelBomPart In oGrandChildAssembly.Parts
                            If CheckIfLinealWeatherStripPart(oGrandChildPart) = True Then
                                LinealPartList.Add(oGrandChildPart)
                            ElseIf CheckIfNonPaintedPurchasedPartWithLength(oGrandChildPart) = True Then
                                NonsPaintedPartList.Add(oGrandChildPart)
                            End If
                        Next
                    Next

                Next
            Next
        Next

        ' Common-level assemblies are scanned to two levels only and get no anodized check.
        For Each oParentAssembly As MultilevelBom In Common.MultiLevelBOM
            For Each oPart As MultilevelBomPart In oParentAssembly.Parts
                If CheckIfLinealWeatherStripPart(oPart) = True Then
                    LinealPartList.Add(oPart)
                ElseIf CheckIfNonPaintedPurchasedPartWithLength(oPart) = True Then
                    NonsPaintedPartList.Add(oPart)
                End If
            Next

            For Each oChildAssembly As MultilevelBom In oParentAssembly
                For Each oChildPart As MultilevelBomPart In oChildAssembly.Parts
                    If CheckIfLinealWeatherStripPart(oChildPart) = True Then
                        LinealPartList.Add(oChildPart)
                    ElseIf CheckIfNonPaintedPurchasedPartWithLength(oChildPart) = True Then
                        NonsPaintedPartList.Add(oChildPart)
                    End If

                Next
            Next
        Next

        If LinealPartList IsNot Nothing Then
            If LinealPartList.Count > 0 Then
                ' Called only when at least one lineal part was found. The painted-extrusion
                ' lookup receives the whole list together with the first window and the first
                ' common-level assembly.
                LookupTrackpointValue_PaintedExtrusionID(Common, Common.Windows(0), LinealPartList, Common.MultiLevelBOM(0))
            End If
        End If
        If NonsPaintedPartList IsNot Nothing Then
            If NonsPaintedPartList.Count > 0 Then
                LookupTrackpointValue_LinealPurchasedPartID(Common, NonsPaintedPartList)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the part's Profile equals its ID, the part is not special order, and the
    ''' profile starts with "B", plus a class test. Weatherstrip, foam or vinyl component needs a
    ''' weatherstrip color, color or item-master field; fiberglass classes need a color; any other
    ''' class needs the item-master field. For example, ID "B100", profile "B100", class Foam with a
    ''' Color instruction returns True.
    ''' </summary>
    Private Function CheckIfLinealWeatherStripPart(ByVal oPart As MultilevelBomPart) As Boolean

        Dim ReturnValue As Boolean = False


        Dim PartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))

        Dim ProductCode As String = GetInstructionValues(oPart.Instructions("Profile"))
        ' The Length test guards Substring(0, 1) below; an empty profile returns False.
        If ProductCode = oPart.ID AndAlso oPart.SpecialOrder = False AndAlso ProductCode.Length > 0 Then
            If ProductCode.Substring(0, 1) = "B" Then
                If PartClass = "Weatherstrip" Or PartClass = "Foam" Or PartClass = "Vinyl Component" Then
                    If oPart.Instructions("Weatherstrip Color") IsNot Nothing Or oPart.Instructions("Color") IsNot Nothing Or oPart.Instructions("Lookup_ItemMasters_Field2") IsNot Nothing Then
                        Return True
                    End If
                ElseIf PartClass.StartsWith("Fiberglass") Then
                    If oPart.Instructions("Color") IsNot Nothing Then
                        Return True
                    End If
                Else
                    If oPart.Instructions("Lookup_ItemMasters_Field2") IsNot Nothing Then
                        Return True
                    End If
                End If
            End If
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns True only for special-order aluminum extrusions that carry both Color and Finish
    ''' Type instructions. The finish must also be a 70% fluoropolymer, anodized, epoxy primer, or
    ''' primed on profile BU705.
    ''' </summary>
    Private Function CheckIfPaintedExtrusionSpecialOrderPart(ByVal oPart As MultilevelBomPart) As Boolean

        Dim ReturnValue As Boolean = False

        If oPart.Instructions("Part Class") IsNot Nothing Then
            If oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                If oPart.Instructions("Color") IsNot Nothing And oPart.Instructions("Finish Type") IsNot Nothing Then
                    If oPart.SpecialOrder = True Then
                        ' Or and And evaluate every operand, so the Profile instruction is read
                        ' for every part that reaches this test, whatever its finish type; a missing
                        ' Profile instruction does not match.
                        If oPart.Instructions("Finish Type").Value.Contains("70% Fluoropolymer") = True Or oPart.Instructions("Finish Type").Value = "Anodized" Or (oPart.Instructions("Profile") IsNot Nothing AndAlso oPart.Instructions("Profile").Value = "BU705" And oPart.Instructions("Finish Type").Value = "Primed") Or oPart.Instructions("Finish Type").Value = "EPOXY PRIMER" Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Complements the weatherstrip test, and every case needs a profile starting with "B" that
    ''' equals the part ID. Extrusion, vinyl, PVC and fiberglass classes qualify when not special
    ''' order and either they have no Color and no item-master field, or their Color is "Mill",
    ''' which ignores the item-master field. Weatherstrip qualifies when it has neither color
    ''' instruction, with no special-order check.
    ''' </summary>
    Private Function CheckIfNonPaintedPurchasedPartWithLength(ByVal oPart As MultilevelBomPart) As Boolean

        Dim ReturnValue As Boolean = False
        ' A missing Part Class leaves PartClass empty, which matches no class, so the method
        ' returns False.
        Dim PartClass As String = ""
        If oPart.Instructions("Part Class") IsNot Nothing Then
            PartClass = oPart.Instructions("Part Class").Value
        End If
        If oPart.Instructions("Profile") IsNot Nothing Then
            If oPart.Instructions("Profile").Value.Length > 0 Then
                If oPart.Instructions("Profile").Value.Substring(0, 1) = "B" Then
                    If oPart.Instructions("Profile").Value = oPart.ID Then
                        If PartClass = "Aluminum Extrusion" Or PartClass = "Vinyl Component" Or PartClass = "PVC Component" Or PartClass = "Fiberglass Component" Or PartClass = "Fiberglass" Or PartClass = "Vinyl Extrusion" Then
                            If oPart.Instructions("Color") Is Nothing And oPart.SpecialOrder = False And oPart.Instructions("Lookup_ItemMasters_Field2") Is Nothing Then
                                Return True
                            ElseIf (oPart.Instructions("Color") IsNot Nothing AndAlso oPart.Instructions("Color").Value = "Mill") And oPart.SpecialOrder = False Then
                                Return True
                            End If
                        ElseIf PartClass = "Weatherstrip" Then
                            If oPart.Instructions("Weatherstrip Color") Is Nothing And oPart.Instructions("Color") Is Nothing Then
                                Return True
                            End If
                        End If

                    End If
                End If
            End If
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns True for aluminum extrusions in an assembly named "Frame" whose profile starts with
    ''' "B" and whose finish is Anodized, except profiles BU702 and BU703; every other case returns
    ''' False.
    ''' </summary>
    Private Function CheckIfAnodizedCutLengthChangeNeeded(ByVal oPart As MultilevelBomPart, ByVal oAssembly As MultilevelBom) As Boolean

        Dim ReturnValue As Boolean = False
        If oAssembly.Name = "Frame" Then
            If oPart.Instructions("Part Class") IsNot Nothing Then
                If oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                    If oPart.Instructions("Profile") IsNot Nothing Then
                        If oPart.Instructions("Profile").Value.Length > 0 Then
                            If oPart.Instructions("Profile").Value.Substring(0, 1) = "B" Then
                                If oPart.Instructions("Finish Type") IsNot Nothing Then
                                    If oPart.Instructions("Finish Type").Value = "Anodized" Then
                                        Select Case oPart.Instructions("Profile").Value
                                            Case "BU702", "BU703"
                                                'no anodized profiles
                                            Case Else
                                                Return True
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return ReturnValue
    End Function

End Class

' Walks a multilevel bill of materials depth-first and writes paint-shop instructions for parts
' that pass its finish checks. On the part it writes a paint request label (1125W), a per-product
' paint parts list entry, a paint group and quantity, and a return department. On the assembly it
' writes interior and exterior paint colors with vendor color codes, a paint route, a lead time
' and a paint release view. The one recursive method reads window questions and part instructions
' and picks either the VistaLuxe paint route or the general Bradedor Paint Shop route. It then
' builds label text from the part's Color instruction. All parts of one assembly are handled in
' order before the method calls itself on each child assembly; Exit Sub stops both, while the jump
' to the closing label skips the remaining parts but still recurses.
Imports ZALDETIA.DataObjectLayer


Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Global Variables and Functions "

    ''' <summary>
    ''' The parent and main sub-assembly of oAssembly, and several window-wide answers, are fetched
    ''' once per call; then each part of oAssembly is examined in turn. Output goes through
    ''' AddNewPartInstruction and AddNewAssemblyInstruction. Several writes are guarded by an
    ''' existence check, so a second pass over the same assembly does not add a second route, label,
    ''' lead time, paint shop flag or return department.
    ''' </summary>
    Private Sub Add_1125W_PaintRequestLabel(ByVal Common As WeltaRia.VSACommon, _
                                            ByVal oWindow As WeltaRia.AWindow, _
                                            ByVal oAssembly As TormeVex.MultilevelBom)

        ' The parent's name decides the Sill skip for primed parts, the numbered area (10 Frame,
        ' 20 Sash, 50 Astragal, 60 Wrapping) in door lists and the sash return department, and the
        ' parent also receives a Paint Shop flag.
        Dim oParentAssembly As TormeVex.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(Common, oAssembly)
        ' The main sub-assembly's name selects which species-finish-color set is read, for both
        ' the interior and the exterior, for every part of this node.
        Dim oMainSubParentAssembly As TormeVex.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)
        ' The sub-mull group comes from the first window of Common, not from oWindow; its WIDs are
        ' matched against window names taken from part and mull instructions when prefit paint
        ' groups are built.
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' The saddle material answer is read only for saddles: "Plastic" lets a saddle with no
        ' Color borrow the panel exterior and interior finishes.
        Dim strSpeciesFinish As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Saddle Material", True)
        Dim strSpeciesFinish_Sash As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        ' Vinyl units use the Manawa parts list, release view and return department instead of the
        ' wood product lines, and get the paint shop lead time whatever the assembly name.
        Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(CType(Common.Windows(0), WeltaRia.Window))
        ' The dev and test server flags are used only for the K-Kron2 door-frame reroute, both in
        ' the Double Hung paint list and in the Double Hung release view.
        Dim bIsOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(CType(Common.Windows(0), WeltaRia.Window))
        Dim bIsOnTestServer As Boolean = CSSharedFunctions.CC_IsUserOnTestServer(CType(Common.Windows(0), WeltaRia.Window))
        ' The component profile prefix FORGENT selects the Manawa list and lead time 8 for Parts
        ' series windows. The component product text decides whether a Casement or Awning with
        ' Swinging Screen is listed as a Casement Assembly.
        Dim strSidelightComponentParts_Profile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True)
        Dim strSidelightComponentParts_Product As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product", True)
        ' This answer is used only to replace the "Loose Component Parts" name before the species,
        ' finish and color lookup.
        Dim strSidelightComponentParts_Type As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True)
        ' The wrapping production line is computed once per call and compared with "Exterior Door
        ' Assembly" to send K-Kron2 or KP2 frame parts of double hung units to the swing door list
        ' and release view.
        Dim strWoodProductionLine As String = GetProductionLine_Wrapping_Wood(Common, oAssembly)

        ' Parts are handled in BOM order. Because several instructions are written only while
        ' missing, the first qualifying part of an assembly sets its general paint shop route,
        ' lead time and release view.
        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts

            ' Paint parts (Part Type exactly "Paint") pass the inner Color gate and the paint shop
            ' test without a Color. On the general path they skip the 1125W label and parts list,
            ' getting only colors, route and paint group.
            Dim bIsPaintPart As Boolean = (GetInstructionValues(oPart.Instructions("Part Type")) = "Paint")

            ' Part Class feeds the outer gate: "Wood Part", any class starting with "Fiberglass",
            ' or "Vinyl Parts" with a real finish type.
            Dim strWoodClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
            Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

            ' The name is reset for every part from the main sub-assembly and then remapped, so
            ' the species lookup receives "Mull Casing" for any mull sub-assembly and the
            ' component part type for loose component parts.
            Dim strMainSubParentAssemblyName As String = oMainSubParentAssembly.Name
            Dim bBeforeSpeciesChange As Boolean

            ' Any name containing "Mull" maps to one name; for example "Vertical Mull" becomes
            ' "Mull Casing".
            If oMainSubParentAssembly.Name.Contains("Mull") Then
                strMainSubParentAssemblyName = "Mull Casing"
            ElseIf (strMainSubParentAssemblyName = "Loose Component Parts") Then
                'WTW-1071
                'Keep track of the Species used for the Loose Component Parts
                strMainSubParentAssemblyName = strSidelightComponentParts_Type
            End If

            'Get Interior
            Dim oSpecFinColInfoI As CSSharedFunctions.MilenixSpeciesFinishColorInfo
            ' This gives the interior finish, color and color code for the mapped name. The finish
            ' is compared with the part's Color to split interior from exterior, and the color and
            ' code feed the vendor color code lookup.
            oSpecFinColInfoI = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), strMainSubParentAssemblyName, "Interior", True)
            'Get Exterior
            Dim oSpecFinColInfoE As CSSharedFunctions.MilenixSpeciesFinishColorInfo
            oSpecFinColInfoE = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), strMainSubParentAssemblyName, "Exterior", True)

            ' These six values are declared inside the loop, so the K-Kron2 substitution applied
            ' to strExteriorFinish for platforms and brackets lasts only for the current part.
            Dim strInteriorFinish As String = oSpecFinColInfoI.Finish
            Dim strInteriorColor As String = oSpecFinColInfoI.Color
            Dim strInteriorColorCode As String = oSpecFinColInfoI.ColorCode
            Dim strExteriorFinish As String = oSpecFinColInfoE.Finish
            Dim strExteriorColor As String = oSpecFinColInfoE.Color
            Dim strExteriorColorCode As String = oSpecFinColInfoE.ColorCode

            ' A jamb liner is any Part Type containing "Jambliner Closure". Jamb liners pass both
            ' gates regardless of class or Color, but are skipped when their item master Field2 is
            ' "White".
            Dim bIsJambLiner As Boolean = GetInstructionValues(oPart.Instructions("Part Type")).Contains("Jambliner Closure")
            '****Include those paint part of Frame and Sash of Sliding Door and Multislide (those have Profiles B9502 and B9506 respectively)**********
            Dim bIsSaddle As Boolean = oPart.Description.Contains("Saddle")
            ' The part is matched by exact ID. Such a door panel takes its colors from the panel
            ' exterior and interior answers rather than its own Color instruction.
            Dim bIsDoorPanel As Boolean = (oPart.ID = "DoorPanel-BradedorSupply") ' WTW-1061
            Dim bIsDoorSaddle As Boolean = (oPart.ID = "DoorSaddle-BradedorSupply") ' WTW-1123
            'WTW-189
            Dim bProductionStain_Door As Boolean = bIsDoorPanel And (strInteriorFinish.Contains("Stain") Or strExteriorFinish.Contains("Stain"))
            ' The door saddle part is flagged by the same Stain test as the door panel above;
            ' either flag ends the whole call just below.
            Dim bProductionStain_Vinyl As Boolean = bIsDoorSaddle And (strInteriorFinish.Contains("Stain") Or strExteriorFinish.Contains("Stain"))

            ' strProfile holds the part's Color instruction, not its Profile; the Profile
            ' instruction is read into profile further down. strProfile is rewritten later for
            ' B0207/B0214/B0218 profiles, door panels, plastic saddles and Parts series windows.
            Dim strProfile As String = GetInstructionValues(oPart.Instructions("Color"))
            Dim strFinishType As String = GetInstructionValues(oPart.Instructions("Finish Type"))

            ' These window checks take only oWindow and are repeated for each part. Radius head
            ' and geometric units are kept off the VistaLuxe paint path and keep the plain
            ' "Prebuild Frame" group in the sliding door block.
            Dim bIsRadiusedHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(CType(oWindow, Window))
            Dim bIsGeometric As Boolean = CSSharedFunctions.CC_IsGeometric(CType(oWindow, Window))
            ' The orientation is read before the B5181/B5159/B5160 step writes Exterior to the
            ' same instruction, so the interior/exterior split below uses the value the part had
            ' on entry.
            Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Species Orientation"))

            Dim bIsStandAloneComponentPartsWoodPart As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(CType(oWindow, Window))
            ' The Profile instruction selects the 8 Mill exception in the double hung and sliding
            ' window lists, and the screen side cover and exterior casing suffixes of the paint
            ' group.
            Dim profile As String = GetInstructionValues(oPart.Instructions("Profile"))

            Dim bIsUltraSingleBox As Boolean = CSSharedFunctions.CC_IsCasementUltraSingleBox(CType(oWindow, Window))
            ' Unit Type "Sash Only" selects the loose sash casement release view, and a Model
            ' containing "Push Out" selects the push out and French casement release view.
            Dim CasementType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type", True)
            Dim WindowModel As String = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            Dim bIsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(CType(oWindow, Window))
            ' The venting sidelite check moves a part whose parent name contains "Screen" to the
            ' Casement Assembly list.
            Dim bIsScreenChannelBeforeSpeciesChange As Boolean = CSSharedFunctions.CC_IsVentingSidelite(CType(oWindow, Window))

            ' A stained BradedorSupply door panel or door saddle ends the call at once. That also
            ' skips the remaining parts and the recursion into child assemblies.
            If bProductionStain_Door = True Then Exit Sub
            If bProductionStain_Vinyl = True Then Exit Sub
            ' The routing name is compared by exact text or substring to choose the paint list,
            ' release view and return department. It is overwritten later for PPS units, screens,
            ' sash or panel parents, vinyl units and astragals.
            Dim strAssemblyName As String = ""

            If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(oWindow.ParentCommon, oAssembly) Then
                'INConsistent setting of "return department" for parts moving direct to wrapping. 
                'Need to use the mainsub name instead (i.e., Exterior Frame/Jamb), so INST will be set
                'right.
                strAssemblyName = GetProductionLine_Wrapping_Wood(Common, oAssembly)
            Else
                ' Assemblies that are not common-level take the unit production line derived from
                ' the assembly's own name.
                strAssemblyName = GetProductionLine_Units_Wood(oWindow, oAssembly.Name)
            End If

            ' For double hung, exterior door and VistaLuxe names, a Color containing "Primed
            ' Latex" clears the paint-part flag. Those primed parts must then pass the normal
            ' Color and paint shop tests.
            If strAssemblyName.Contains("Double Hung") _
                     Or strAssemblyName.Contains("Exterior Door") _
                     Or strAssemblyName.Contains("VistaLuxe") Then
                If strProfile.Contains("Primed Latex") = True Then bIsPaintPart = False
            End If

            ' This is set for a Screen Channel part of a wood screen unit that has a Species. It
            ' lets the part through the outer gate and, on the VistaLuxe path, sends it to the
            ' general paint shop route.
            Dim bProductionStain_ScreenChannel As Boolean = False
            'WTW-1642 - allow the production for stain woodscreen
            If GetInstructionValues(oPart.Instructions("Part Type")) = "Screen Channel" And _
                CSSharedFunctions.CC_IsWoodScreen(CType(oWindow, Window)) = True And _
                GetInstructionValues(oPart.Instructions("Species")) <> "" Then ' WTW-1063

                bProductionStain_ScreenChannel = True
            End If

            ' This is true when the part was bought primed but ordered in another color, for
            ' example Purchased Color "Primed" with Color "White". Such parts pass the outer gate
            ' whatever their class.
            Dim bTurnedToPrimedLatex_PurchasedPrimed As Boolean = _
                GetInstructionValues(oPart.Instructions("Purchased Color")) = "Primed" And GetInstructionValues(oPart.Instructions("Color")) <> "Primed"

            ' Flat or raised panel parts still set the paint shop lead time in an assembly whose
            ' name contains "Panel".
            Dim bPanel As Boolean = _
                oPart.Description.Contains("Flat Panel") Or oPart.Description.Contains("Raised Panel")

            ' This is the outer gate; parts failing it get nothing. Vinyl parts qualify only with
            ' a Finish Type other than "Unfinished" or empty.
            If strWoodClass = "Wood Part" Or strWoodClass.StartsWith("Fiberglass") _
                        Or bIsJambLiner = True Or bIsSaddle = True _
                        Or bIsDoorPanel Or bProductionStain_ScreenChannel _
                        Or bTurnedToPrimedLatex_PurchasedPrimed _
                        Or (strWoodClass = "Vinyl Parts" And (strFinishType <> "Unfinished" And strFinishType <> "")) Then 'WTW-458

                ' Among parts whose Color is plain "Primed Latex", only build-first-frame parts
                ' under an Exterior Door routing name continue. On sliding and swinging doors,
                ' build-first-frame parts get the "Prebuild Frame" paint group.
                Dim bBuildFirstFrameBoolean As Boolean = CheckIfBuildFirstFrame(Common, oWindow, oAssembly, oPart)

                'WTW-1011
                Dim strInteriorFinish_DoorPanel As String = ""
                Dim bIsExteriorFinishForExteriorInteriorFinish As Boolean = False

                ' This is the inner gate: a real Color, or one of the part kinds that take colors
                ' elsewhere (paint part, jamb liner, saddle, door panel).
                If (strProfile <> "" And strProfile <> "Unfinished") Or bIsPaintPart = True Or _
                   bIsJambLiner = True Or bIsSaddle = True Or bIsDoorPanel Then

                    'WTW-1296
                    If bIsJambLiner = True Then
                        Dim strColorForJambLiner As String = GetInstructionValues(oPart.Instructions("Lookup_ItemMasters_Field2"))
                        If strColorForJambLiner = "White" Then Continue For
                    End If

                    'WTW-1006
                    If bIsSaddle = True AndAlso bProductionStain_Door = False Then
                        ' A plastic saddle with no Color borrows the panel exterior finish as its
                        ' Color and the panel interior finish as its second side, and the flag
                        ' makes its label read "Exterior ... : Interior ...". A saddle of any
                        ' other material with no Color is skipped.
                        If strSpeciesFinish = "Plastic" AndAlso strProfile = "" Then
                            bIsExteriorFinishForExteriorInteriorFinish = True
                            strProfile = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Panel", "Exterior", True).ColorFinish
                            strInteriorFinish_DoorPanel = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Panel", "Interior", True).ColorFinish

                            'if both exterior & interior finish is blank then continue
                            If strProfile = "" AndAlso strInteriorFinish_DoorPanel = "" Then Continue For
                        ElseIf strProfile = "" Then
                            Continue For
                        End If
                    End If

                    'Leave out DoorPanel-BradedorSupply - This part doesn't go through paint
                    'WTW-1011
                    If bIsDoorPanel = True AndAlso bProductionStain_Door = False Then
                        ' Door panels always take both sides from the panel answers, replacing any
                        ' Color instruction. With both sides blank the panel does not go through
                        ' paint and is skipped.
                        bIsExteriorFinishForExteriorInteriorFinish = True
                        strProfile = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Panel", "Exterior", True).ColorFinish
                        strInteriorFinish_DoorPanel = CSSharedFunctions.GetSpeciesFinishColorDescription(CType(oWindow, Window), "Panel", "Interior", True).ColorFinish
                        If strProfile = "" AndAlso strInteriorFinish_DoorPanel = "" Then Continue For
                    End If

                    ' These three profiles are forced to Exterior species orientation. The same
                    ' profiles form the 8 Mill exception in the double hung and sliding window
                    ' lists.
                    If GetInstructionValues(oPart.Instructions("Profile")) = "B5181" _
                        Or GetInstructionValues(oPart.Instructions("Profile")) = "B5159" _
                        Or GetInstructionValues(oPart.Instructions("Profile")) = "B5160" Then
                        AddNewPartInstruction(oPart, "Species Orientation", "Exterior")
                        bBeforeSpeciesChange = True
                    End If


                    'Update 20080922
                    If GetInstructionValues(oPart.Instructions("Profile")) = "B0207" _
                        Or GetInstructionValues(oPart.Instructions("Profile")) = "B0214" _
                        Or GetInstructionValues(oPart.Instructions("Profile")) = "B0218" Then
                        ' For profiles B0207, B0214 and B0218, the Finish Type replaces the Color
                        ' as the text used for routing and labels from here on.
                        strProfile = strFinishType

                    End If

                    ' Route codes are appended directly to this routing list of the assembly.
                    Dim oRoutings As ArrayList = oAssembly.Routing

                    ' This is the VistaLuxe path: a VistaLuxe series unit that is not a
                    ' complementary product or wood core, not on the VistaLuxe Window Assembly
                    ' line, and neither radius head nor geometric. Every And and AndAlso term must
                    ' hold.
                    If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(CType(oWindow, Window)) = False _
                       AndAlso CSSharedFunctions.CC_IsVistaLuxeWoodCore(CType(oWindow, Window)) = False _
                       AndAlso (Not (strAssemblyName = "VistaLuxe Window Assembly") And _
                       Not (bIsRadiusedHead = True)) And Not (bIsGeometric = True) Then
                        ' Only these finishes take the VistaLuxe route. Other finishes fall
                        ' through to the general path, except plain "Primed Latex", which ends the
                        ' call in the Else below.
                        If strProfile.Contains("Colored Prefinish") Or strProfile.Contains("Stain with Double Coat Sealer") _
                                Or strProfile.Contains("Interior Paint") _
                                Or strProfile.Contains("TopCoat H2O Clear/Exterior") _
                                Or strProfile.Contains("Double Coat Clear") Then


                            'Update 20081106 - 1338M instruction

                            If bProductionStain_ScreenChannel Then
                                ' A stained wood screen channel goes to the general Bradedor Paint
                                ' Shop route, code 104, instead of the VistaLuxe paint route.
                                ' Route and lead time are added only once per assembly.
                                If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") = False Then
                                    CSSharedFunctions.BOM_AddRouteCodes(oRoutings, "Bradedor Paint Shop", 104, 0, 0.0)
                                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", 2)
                                End If
                            Else
                                ' Every other finish on this path goes to the VistaLuxe paint
                                ' route 185, with lead time 2, added once per assembly.
                                If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Paint") = False Then
                                    CSSharedFunctions.BOM_AddRouteCodes(oRoutings, "Bradedor VistaLuxe Paint", 185, 0, 0.0)
                                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Paint", 2)
                                End If
                            End If

                            ' A part that already has a 1125W label is left alone, so running
                            ' again does not duplicate its instructions. The route above is still
                            ' checked for it.
                            If oPart.Instructions("1125W - Paint Request Label") Is Nothing = False Then
                                Continue For
                            End If

                            ' A dash marks a side that is not painted. It is written when no
                            ' branch below sets that side, and it suppresses the vendor color code
                            ' lookup for that side.
                            Dim strInteriorColorFinish As String = "-"
                            Dim strExteriorColorFinish As String = "-"
                            ' A slash-separated Color names both sides, interior first.
                            ' "White/Black" gives interior White and exterior Black; "TopCoat H2O
                            ' Clear/Exterior" gives interior "TopCoat H2O Clear" and exterior
                            ' "Exterior".
                            Dim objWI_Colors() As String = Split(strProfile, "/")

                            ' The branches are tried in order and only the first match sets a
                            ' side. With a single value, a Color that does not contain the window
                            ' exterior finish, while the two window finishes differ, becomes
                            ' interior. An empty exterior finish never takes that branch, because
                            ' every string contains the empty string.
                            If objWI_Colors.Length > 1 Then
                                'Priming part for paint.
                                'Part Type is likely Panel, Saddle, Astragal etc
                                strInteriorColorFinish = objWI_Colors(0)
                                strExteriorColorFinish = objWI_Colors(1)
                            ElseIf strProfile.Contains(strExteriorFinish) = False And strInteriorFinish <> strExteriorFinish Then
                                'Priming part part for paint
                                'Part Type is likely Panel, Saddle, Astragal etc
                                strInteriorColorFinish = strProfile
                                ' An interior Double Coat Clear on a ship loose part becomes
                                ' "Double Coat Clear (Water Based)". That exact text is matched
                                ' again below to reword the label.
                                If strInteriorColorFinish = "Double Coat Clear" Then
                                    'WTW-1390
                                    'Check if it is watered-based color then append a note at the end of the Color
                                    If oPart.Instructions("Ship Loose") IsNot Nothing AndAlso _
                                    oPart.Instructions("Ship Loose").Value = "Yes" Then
                                        strInteriorColorFinish = strInteriorColorFinish + " (Water Based)"
                                    End If
                                End If
                            ElseIf strPartOrientation = "Both Interior/Exterior" And objWI_Colors.Length = 1 And strProfile.Contains(strInteriorFinish) = False Then
                                'Priming part for paint
                                'Part Type is likely Jamblinder, Sashlinder
                                strExteriorColorFinish = strProfile
                                ' A both-sides part whose single Color does not mention the
                                ' interior finish is painted on the exterior only.
                                strInteriorColorFinish = "-"
                            ElseIf strPartOrientation.Contains("Interior") = True And strInteriorFinish <> "Unfinished" Then
                                'WTW-1390
                                'Check if it is watered-based color then append a note at the end of the Color
                                strInteriorColorFinish = strProfile
                                ' This branch is reached when the orientation contains Interior
                                ' and the interior finish is not "Unfinished". That includes "Both
                                ' Interior/Exterior" parts whose Color does contain the interior
                                ' finish. The water based note is added the same way.
                                If strInteriorColorFinish = "Double Coat Clear" Then
                                    If oPart.Instructions("Ship Loose") IsNot Nothing AndAlso _
                                        oPart.Instructions("Ship Loose").Value = "Yes" Then
                                        strInteriorColorFinish = strInteriorColorFinish + " (Water Based)"
                                    End If
                                End If
                            ElseIf strProfile <> "" Then
                                'Priming part is for both
                                'Part Type is likely Jamblinder, Sashlinder
                                strExteriorColorFinish = strProfile
                            End If

                            ' These colors go on the assembly rather than the part, from every
                            ' part that reaches this point.
                            AddNewAssemblyInstruction(oAssembly, "Interior Paint Color", strInteriorColorFinish)
                            AddNewAssemblyInstruction(oAssembly, "Exterior Paint Color", strExteriorColorFinish)

                            'Get Interior/Exterior Paint Vendor Color code 
                            'Include Vendor ID
                            'WTW-1806 -  Cardinal Ultra Series
                            Dim strIColor As String = "-"
                            ' The vendor code is looked up from the window-level finish, color and
                            ' color code for that side, not from the split Color text. A dash
                            ' result adds no instruction.
                            If strInteriorColorFinish <> "-" Then
                                strIColor = Add_1125W_PaintRequestLabel_GetVendorColorCode(oWindow, strInteriorFinish, _
                                        strInteriorColor, strInteriorColorCode)
                            End If

                            If strIColor <> "-" Then AddNewAssemblyInstruction(oAssembly, "Interior Paint Vendor Color Code", strIColor)

                            Dim strEColor As String = "-"
                            If strExteriorColorFinish <> "-" Then
                                strEColor = Add_1125W_PaintRequestLabel_GetVendorColorCode(oWindow, strExteriorFinish, _
                                        strExteriorColor, strExteriorColorCode)
                            End If

                            If strEColor <> "-" Then AddNewAssemblyInstruction(oAssembly, "Exterior Paint Vendor Color Code", strEColor)

                            'WTW-1390
                            Dim strPaintRequestInfo As String = ""
                            ' The label starts as the full Color text, for example "Interior
                            ' Paint". The one exception is a ship loose part whose interior side
                            ' became the water based text.
                            strPaintRequestInfo = strProfile
                            'If Paint Request info contains Double Coat Clear (Water Based)
                            'Compare against (Water Based) text in case it is changed
                            If strInteriorColorFinish = "Double Coat Clear (Water Based)" AndAlso _
                                oPart.Instructions("Ship Loose") IsNot Nothing AndAlso oPart.Instructions("Ship Loose").Value = "Yes" Then
                                'if water based then update the entire text with strInteriorColorFinish
                                'Since Water based info always be in the upper side
                                strPaintRequestInfo = strInteriorColorFinish
                            End If

                            'WTW-2000
                            strPaintRequestInfo = oWindow.VisualIndicator & " " & strPaintRequestInfo
                            ' The same text, for example "W1 Interior Paint" for visual indicator
                            ' W1, goes on both the 1125W label and the VistaLuxe paint parts list.
                            AddNewPartInstruction(oPart, "1125W - Paint Request Label", strPaintRequestInfo)
                            AddNewPartInstruction(oPart, "1257W - VistaLuxe Paint Parts List", strPaintRequestInfo)

                            ' After painting, the part returns to the routing line chosen earlier
                            ' from the assembly.
                            AddNewAssemblyInstruction(oAssembly, "Paint Shop", "Must Go to Paint Shop")
                            AddNewPartInstruction(oPart, "Return Department", strAssemblyName)

                            ' The paint group is Profile and Part Type joined by a space. Profile
                            ' 4194 with Part Type Rail gives "4194 Rail", and with a side cover
                            ' answer X it becomes "4194 Rail (X)".
                            Dim strPntGrp As String = GetInstructionValues(oPart.Instructions("Profile")) & " " & GetInstructionValues(oPart.Instructions("Part Type"))

                            Select Case profile
                                Case "4194", "4195"
                                    Dim strScreenSideCover As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen Side Cover", True)
                                    If strScreenSideCover.Length > 0 Then
                                        strPntGrp = strPntGrp & " (" & strScreenSideCover & ")"
                                    End If
                            End Select

                            ' Comparing a Single with Nothing compares it with 0, so a zero
                            ' quantity is written as 1.
                            Dim strPaintGroupQuantity As Single = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))
                            If strPaintGroupQuantity = Nothing Then strPaintGroupQuantity = 1

                            AddNewPartInstruction(oPart, "Paint Group", strPntGrp)
                            AddNewPartInstruction(oPart, "Paint Group Quantity", strPaintGroupQuantity)

                            ' Rails and stiles use the advance release; the VistaLuxe Door
                            ' Assembly line overrides both with the door view.
                            Dim strPaintReleaseAA As String = "2115W - VistaLuxe Window Paint"
                            If strPartType = "Rail" Or strPartType = "Stile" Then
                                strPaintReleaseAA = "2186W - VistaLuxe Advance Paint Release"
                            End If
                            If strAssemblyName = "VistaLuxe Door Assembly" Then
                                strPaintReleaseAA = "2116W - VistaLuxe Door Paint"
                            End If
                            AddNewAssemblyInstruction(oAssembly, "Paint Releasing View", strPaintReleaseAA)
                            ' The VistaLuxe path is complete for this part, and the general paint
                            ' shop handling below is skipped.
                            Continue For
                        Else
                            ' Plain "Primed Latex" on the VistaLuxe path ends the whole call.
                            ' Later parts and all child assemblies of this node are left
                            ' unprocessed.
                            If strProfile = "Primed Latex" Then Exit Sub
                        End If
                    End If

                    ' VB evaluates And before Or, so the test is Double Hung, or Exterior Door
                    ' without build-first-frame. A matching part of a non-vinyl unit under a Sill
                    ' parent is skipped. Otherwise the jump stops this assembly's remaining parts,
                    ' but the child recursion still runs.
                    If strProfile = "Primed Latex/Primed Latex" Then
                        If strAssemblyName.Contains("Double Hung") _
                            Or strAssemblyName.Contains("Exterior Door") And bBuildFirstFrameBoolean = False Then
                            If oParentAssembly.Name.Contains("Sill") = True And bIsVinyl = False Then
                                Continue For
                            End If
                            GoTo DONT_ADD_1125W_PAINTREQUESTLABEL
                        End If
                    End If
                    '****This function is will not add "1125W - Paint Request Label" value for Casement Frame/Jamb (exterior and interior are primed latex- this instruction will be add on the ***"Build First Frame" part)
                    If strAssemblyName = "Casement Assembly" And CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Bundling") = True Then
                        ' This rule is checked only for casement assemblies already routed to
                        ' Bradedor Bundling. The jump ends this assembly's parts and continues
                        ' with the child recursion.
                        If strProfile = "Primed Latex" Then
                            GoTo DONT_ADD_1125W_PAINTREQUESTLABEL
                        End If
                    End If

                    'WTW-1226 
                    If strProfile = "Primed Latex/Primed Latex" OrElse strProfile = "Unfinished/Primed Latex" OrElse strProfile = "Primed Latex/Unfinished" Then GoTo DONT_ADD_1125W_PAINTREQUESTLABEL
                    'Removed the code below that checks for unit type or if painted on both sides because during task order it was determined that 
                    'they want to incorporate paint label wrte for all the window that goes to paint shop regardless of the unit type or painted on both sides
                    If strProfile = "Primed Latex" Then
                        ' Plain "Primed Latex" continues only when the routing name contains
                        ' Exterior Door and the part is build-first-frame. Every other case jumps
                        ' to the recursion, skipping the rest of the parts.
                        If strAssemblyName.Contains("Exterior Door") = False Or bBuildFirstFrameBoolean = False Then
                            GoTo DONT_ADD_1125W_PAINTREQUESTLABEL
                        End If
                    End If
                    ' The paint shop test is applied to the Color. Door panels and plastic saddles
                    ' may pass on their interior side instead, and paint parts pass regardless.
                    If (CheckIfBradedorPaintShopPart(oWindow, oAssembly, oPart, strProfile) = True Or (bIsExteriorFinishForExteriorInteriorFinish = True And CheckIfBradedorPaintShopPart(oWindow, oAssembly, oPart, strInteriorFinish_DoorPanel) = True) Or bIsPaintPart) Then
                        ' The steps below add prefixes and suffixes in order, and a later step can
                        ' replace the whole text. With the exterior/interior flag set, exterior
                        ' Black and interior White give "Exterior Black : Interior White".
                        Dim str1125W_Color_Finish As String = strProfile
                        'VistaLuxe
                        If oWindow.SeriesName = "VistaLuxe Collection" AndAlso (CSSharedFunctions.CC_IsVistaLuxeWoodCore(CType(oWindow, Window)) = True Or strAssemblyName = "VistaLuxe Window Assembly") Then
                            ' VistaLuxe wood core or VistaLuxe Window Assembly parts get a water
                            ' base prefix for these finishes; "Colored Prefinish" becomes "Water
                            ' Base Colored Prefinish".
                            If strProfile.Contains("Colored Prefinish") = True Or strProfile.Contains("Stain with Double Coat Sealer") = True Or strProfile.Contains("TopCoat H2O Clear/Exterior") = True Then
                                str1125W_Color_Finish = "Water Base " & strProfile
                            Else
                                str1125W_Color_Finish = strProfile

                            End If

                        End If

                        '*************************************
                        '*****Populate the correct Interior/Exterior and Color information on paint request lable for VistaLuxe Door parts
                        If bIsExteriorFinishForExteriorInteriorFinish = True Then str1125W_Color_Finish = "Exterior " & str1125W_Color_Finish & " : Interior " & strInteriorFinish_DoorPanel
                        'BEGIN - WTW-1258 - To match Product Name in Part w/ Component Parts at the Window/Unit information
                        If oWindow.SeriesName = "Parts" AndAlso Not str1125W_Color_Finish.Contains(strFinishType) Then
                            ' For the Parts series, a finish type missing from the label is
                            ' appended to strProfile, which then replaces the whole label and
                            ' feeds the color split below. Color "White" with Finish Type "Paint"
                            ' gives "White Paint". An empty finish type changes nothing.
                            strProfile = strProfile & " " & strFinishType
                            str1125W_Color_Finish = strProfile
                        End If
                        'END - WTW-1258

                        'BEGIN - WTW-1684 - Handle Oversized Paint Part
                        If GetInstructionValues_Numeric(oPart.Instructions("Cut Length")) > 110 _
                            Then

                            ' Parts with a Cut Length over 110 get a suffix, so "Black" becomes
                            ' "Black-Oversized".
                            str1125W_Color_Finish = str1125W_Color_Finish & "-Oversized"

                        End If
                        'END - WTW-1684 - Handle Oversized Paint Part

                        If oWindow.SeriesName = "Forgent Series" Then
                            ' Forgent Series labels are reset to the Color text, so the water
                            ' base, Exterior/Interior and oversized additions above do not appear
                            ' for them.
                            str1125W_Color_Finish = strProfile
                        End If

                        ' Paint parts skip the label and parts lists and go straight to the color
                        ' split.
                        If bIsPaintPart = False Then
                            AddNewPartInstruction(oPart, "1125W - Paint Request Label", str1125W_Color_Finish)

                            'WTW-1460
                            Dim bUnitWithColoredPPS As Boolean = False
                            ' A Casement or Awning component product with a swinging screen is
                            ' listed as a Casement Assembly, even inside a Parts series window.
                            If (strSidelightComponentParts_Product.Contains("Casement") = True Or _
                                strSidelightComponentParts_Product.Contains("Awning") = True) And _
                                strSidelightComponentParts_Product.Contains("Swinging Screen") = True Then
                                strAssemblyName = "Casement Assembly"
                                bUnitWithColoredPPS = True
                            End If

                            ' Comparisons run left to right, so the first test is SeriesName not
                            ' equal to "Parts". Windows whose series is exactly "Parts" reach the
                            ' FORGENT branch below unless they are colored PPS units.
                            If oWindow.SeriesName = "Parts" = False OrElse bUnitWithColoredPPS = True Then
                                If bIsVinyl = False Then
                                    'WTW-1173
                                    If oParentAssembly.Name.Contains("Screen") AndAlso bIsScreenChannelBeforeSpeciesChange Then
                                        strAssemblyName = "Casement Assembly"
                                    End If

                                    ' After the label is written, str1125W_Color_Finish is reused
                                    ' as the parts list value. The door lists replace it with a
                                    ' numbered area such as "10 Frame" or "60 Wrapping", chosen
                                    ' from the parent name in the order tested.
                                    Select Case strAssemblyName
                                        Case Is = "Exterior Door Assembly"
                                            If oParentAssembly.Name.Contains("Frame") = True Then
                                                str1125W_Color_Finish = "10 Frame"
                                            ElseIf oParentAssembly.Name.Contains("Panel") = True _
                                                    Or oParentAssembly.Name.Contains("PDL") = True Then
                                                str1125W_Color_Finish = "20 Sash"
                                            ElseIf oParentAssembly.Name.Contains("Astragal") = True Then
                                                str1125W_Color_Finish = "50 Astragal"
                                            ElseIf CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
                                                ' A common-level assembly that is not under a frame,
                                                ' panel, PDL or astragal parent is listed as
                                                ' wrapping; anything else defaults to frame.
                                                str1125W_Color_Finish = "60 Wrapping"
                                            Else
                                                str1125W_Color_Finish = "10 Frame"
                                            End If
                                            AddNewPartInstruction(oPart, "1259W - Swing Door Paint Parts List", str1125W_Color_Finish)
                                        Case Is = "Double Hung Assembly"
                                            ' The 8 Mill profiles are left off the list when the
                                            ' part ID equals the profile or its item master Field2
                                            ' is "Natural".
                                            If (profile = "B5181" Or profile = "B5159" Or profile = "B5160") And _
                                              (oPart.ID = profile Or GetInstructionValues(oPart.Instructions("Lookup_ItemMasters_Field2")) = "Natural") Then
                                                'Do nothing - this 8 Mill can go to ProdLine large double hung at wrapping if 8 Mill STD color is selected'
                                            Else
                                                'if Color is K-Kron2 then send this to Paint Scan at Wrapping - Part Production Area is "Bradedor Large / Double Hung", should be Bradedor Door" - This part is processed at Door Production 
                                                If strWoodProductionLine = "Exterior Door Assembly" And _
                                                    oParentAssembly.Name = "Frame" And (strProfile.Contains("K-Kron2") Or strProfile.Contains("KP2")) And _
                                                    (bIsOnDevServer = True Or bIsOnTestServer = True) Then
                                                    ' Only on dev or test servers, a K-Kron2 or KP2 part
                                                    ' under a parent named exactly "Frame", whose
                                                    ' wrapping line is the exterior door line, goes to
                                                    ' the swing door list.
                                                    AddNewPartInstruction(oPart, "1259W - Swing Door Paint Parts List", str1125W_Color_Finish)
                                                Else
                                                    AddNewPartInstruction(oPart, "1267W - Double Hung Paint Parts List", str1125W_Color_Finish)
                                                End If
                                            End If
                                        Case Is = "Sliding Window Assembly"
                                            If (profile = "B5181" Or profile = "B5159" Or profile = "B5160") And _
                                              (oPart.ID = profile Or GetInstructionValues(oPart.Instructions("Lookup_ItemMasters_Field2")) = "Natural") Then
                                                'Do nothing - this 8 Mill can go to ProdLine large double hung at wrapping if 8 Mill STD color is selected'
                                            Else
                                                AddNewPartInstruction(oPart, "1267W - Double Hung Paint Parts List", str1125W_Color_Finish)
                                            End If
                                        ' Casement and push out casement assemblies share one
                                        ' list.
                                        Case Is = "Casement Assembly", "Casement Push Out Assembly"
                                            AddNewPartInstruction(oPart, "1264W - Casement Paint Parts List", str1125W_Color_Finish)
                                        Case Is = "Sliding Patio Door Assembly"
                                            AddNewPartInstruction(oPart, "1077W - Paint Parts List", str1125W_Color_Finish)
                                        Case Is = "MultiSlide Door Assembly"
                                            AddNewPartInstruction(oPart, "1077W - Paint Parts List", str1125W_Color_Finish)
                                        Case Is = "Folding Door Assembly"
                                            AddNewPartInstruction(oPart, "1077W - Paint Parts List", str1125W_Color_Finish)
                                        Case "VistaLuxe Door Assembly"
                                            ' VistaLuxe lists carry the window visual indicator in
                                            ' front, matching the text written on the VistaLuxe
                                            ' path.
                                            str1125W_Color_Finish = oWindow.VisualIndicator & " " & str1125W_Color_Finish
                                            AddNewPartInstruction(oPart, "1257W - VistaLuxe Paint Parts List", str1125W_Color_Finish)
                                        Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                            'WTW-2000
                                            str1125W_Color_Finish = oWindow.VisualIndicator & " " & str1125W_Color_Finish
                                            AddNewPartInstruction(oPart, "1257W - VistaLuxe Paint Parts List", str1125W_Color_Finish)
                                        Case "Swing Door Transom Assembly"
                                            ' Transom parent names map as in the door case, except
                                            ' that Sash also counts as "20 Sash" and Casing or
                                            ' Jambs count as "60 Wrapping".
                                            If oParentAssembly.Name.Contains("Frame") = True Then
                                                str1125W_Color_Finish = "10 Frame"
                                            ElseIf oParentAssembly.Name.Contains("Panel") = True _
                                                    Or oParentAssembly.Name.Contains("Sash") = True _
                                                    Or oParentAssembly.Name.Contains("PDL") = True Then
                                                str1125W_Color_Finish = "20 Sash"
                                            ElseIf oParentAssembly.Name.Contains("Astragal") = True Then
                                                str1125W_Color_Finish = "50 Astragal"
                                            ElseIf oParentAssembly.Name.Contains("Casing") = True _
                                                    Or oParentAssembly.Name.Contains("Jambs") = True Then
                                                str1125W_Color_Finish = "60 Wrapping"
                                            Else
                                                str1125W_Color_Finish = "10 Frame"
                                            End If
                                            AddNewPartInstruction(oPart, "1265W - Door Transom Paint Parts List", str1125W_Color_Finish)
                                        Case Else
                                            ' Assembly names not listed use the general 1077W
                                            ' list.
                                            AddNewPartInstruction(oPart, "1077W - Paint Parts List", str1125W_Color_Finish)
                                    End Select
                                Else
                                    ' Vinyl units use the Manawa list whatever the assembly name.
                                    AddNewPartInstruction(oPart, "1338M - Manawa Paint Parts List", str1125W_Color_Finish)
                                End If
                            ElseIf oWindow.SeriesName.Contains("Parts") AndAlso strSidelightComponentParts_Profile.StartsWith("FORGENT") Then 'WTW-1068
                                ' This is reached only when the series is exactly "Parts" without
                                ' a colored PPS product, and it needs a component profile starting
                                ' with FORGENT. Other Parts windows get no parts list entry.
                                AddNewPartInstruction(oPart, "1338M - Manawa Paint Parts List", str1125W_Color_Finish)
                            End If
                        End If

                        ' This second color split serves the general paint shop path and runs for
                        ' paint parts too. It follows the VistaLuxe split, but adds a door panel
                        ' branch and has no water based note.
                        Dim strInteriorColorFinish As String = "-"
                        Dim strExteriorColorFinish As String = "-"

                        'WTW-1165
                        If (strPartType = "Insulated Platform" Or strPartType = "Support Brackets") And _
                           (strExteriorFinish.Contains("70% Fluoropolymer") Or strExteriorFinish = "Anodized" Or strExteriorFinish = "Polyester") Then
                            ' Insulated platforms and support brackets with these exterior
                            ' finishes use K-Kron2 as the exterior finish. That changes both the
                            ' split comparisons and the exterior vendor code lookup.
                            strExteriorFinish = "K-Kron2"
                        End If

                        Dim objWI_Colors() As String = Split(strProfile, "/")
                        If objWI_Colors.Length > 1 Then
                            'Priming part for paint.
                            'Part Type is likely Panel, Saddle
                            strInteriorColorFinish = objWI_Colors(0)
                            strExteriorColorFinish = objWI_Colors(1)
                        ElseIf bIsDoorPanel = True AndAlso bProductionStain_Door = False Then
                            'DO NOT DELETE NEXT TWO CHECKS/LINES OF CODE.  IF EXTERIOR
                            'AND INTERIOR SIDES HAVE NO VALUES, THEN THE PANEL IS NOT 
                            'GOING THROUGH PAINT.  THIS FIX WAS DONE AS PART OF PDS-1592
                            'AND WAS MADE BECAUSE THIS IS HOW THEY SET THE INSTRUCTIONS
                            'UP (COLORS FOR PANELS GO IN THE INTERIOR AND EXTERIOR
                            'VALUES), NOT USING THE PROFILE LIKE FOR SADDLES ETC.
                            'IF THEY EVER DECIDE IN THE FUTURE TO USE PRODUCT 
                            'SPECIFICATIONS FOR THE PANELS THEN, THIS NEEDS TO BE 
                            'CHANGED AND ACCOUNTED FOR!!!!!!!
                            If strInteriorFinish_DoorPanel <> "" AndAlso strInteriorFinish_DoorPanel <> "Unfinished" Then
                                ' Each panel side is set only when it has a real finish, so a
                                ' panel with an "Unfinished" interior keeps the dash on that side.
                                strInteriorColorFinish = strInteriorFinish_DoorPanel
                            End If
                            If strProfile <> "" AndAlso strProfile <> "Unfinished" Then
                                strExteriorColorFinish = strProfile
                            End If
                        ElseIf strProfile.Contains(strExteriorFinish) = False And strInteriorFinish <> strExteriorFinish Then
                            ' This uses the same rule as the VistaLuxe split: a Color that does
                            ' not contain the exterior finish, with differing window finishes, is
                            ' the interior.
                            strInteriorColorFinish = strProfile
                        ElseIf strPartOrientation = "Both Interior/Exterior" And objWI_Colors.Length = 1 And strProfile.Contains(strInteriorFinish) = False Then
                            strExteriorColorFinish = strProfile
                            strInteriorColorFinish = "-"
                        ElseIf strPartOrientation.Contains("Interior") = True And strInteriorFinish <> "Unfinished" Then
                            strInteriorColorFinish = strProfile
                        ElseIf strProfile <> "" Then
                            strExteriorColorFinish = strProfile
                        End If

                        'Populate the "Production Color" attrbute of Interior Paint Color
                        If oWindow.SeriesName = "Forgent Series" Then
                            ' Forgent Series writes the full Color text as the interior color,
                            ' even when it names both sides.
                            AddNewAssemblyInstruction(oAssembly, "Interior Paint Color", strProfile)
                        Else
                            AddNewAssemblyInstruction(oAssembly, "Interior Paint Color", strInteriorColorFinish)
                        End If

                        AddNewAssemblyInstruction(oAssembly, "Exterior Paint Color", strExteriorColorFinish)

                        'Get Interior/Exterior Paint Vendor Color code 
                        'Include Vendor ID
                        'WTW-1806 -  Cardinal Ultra Series
                        Dim strIColor As String = "-"
                        ' This is the same vendor lookup as on the VistaLuxe path; a side left as
                        ' a dash never calls it.
                        If strInteriorColorFinish <> "-" Then
                            strIColor = Add_1125W_PaintRequestLabel_GetVendorColorCode(oWindow, strInteriorFinish, _
                                    strInteriorColor, strInteriorColorCode)
                        End If

                        If strIColor <> "-" Then AddNewAssemblyInstruction(oAssembly, "Interior Paint Vendor Color Code", strIColor)

                        Dim strEColor As String = "-"
                        If strExteriorColorFinish <> "-" Then
                            strEColor = Add_1125W_PaintRequestLabel_GetVendorColorCode(oWindow, strExteriorFinish, _
                                    strExteriorColor, strExteriorColorCode)
                        End If

                        If strEColor <> "-" Then AddNewAssemblyInstruction(oAssembly, "Exterior Paint Vendor Color Code", strEColor)

                        'paint location-(Bradedor Paint Shop','Bradedor VistaLuxe Paint")

                        If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") = False Then

                            ' Route 104, the lead time and the release view below are set only by
                            ' the first part that reaches this point for the assembly, because the
                            ' block runs only while the route is absent.
                            CSSharedFunctions.BOM_AddRouteCodes(oRoutings, "Bradedor Paint Shop", 104, 0, 0.0)


                            ' The default lead time is 2. For VistaLuxe units that are not
                            ' complementary products or on the window assembly line, stain with
                            ' sealer or colored prefinish gives 3, and KP2 Primed, Double Coat
                            ' Sealer, Double Coat Clear or K-Kron2 give 4. Forgent Series and
                            ' FORGENT component parts give 8.
                            Dim Paint As Integer = 2
                            If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CSSharedFunctions.CC_IsComplementaryProducts(CType(oWindow, Window)) = False _
                               AndAlso strAssemblyName <> "VistaLuxe Window Assembly" Then

                                If strProfile = "Stain with Double Coat Sealer" Or strProfile = "Colored Prefinish" Then ' VistaLuxe Instructions page RTM - SI00179
                                    Paint = Paint + 1
                                    '---------------------------------------------------------------------------
                                    'Change leadtime from "5" to "2" in Window Overview
                                ElseIf strProfile = "KP2 Primed" Or strProfile = "Double Coat Sealer" Or strProfile = "Double Coat Clear" Or strProfile = "K-Kron2" _
                                Or strProfile = "KP2 Primed" Or strProfile = "K-Kron2" Then

                                    'Found out that when Color is K-Kron2 then leadtime will be 4 to acount for the availability delay.
                                    Paint = 4

                                End If

                            ElseIf oWindow.SeriesName = "Forgent Series" Then
                                Paint = 8
                            ElseIf oWindow.SeriesName.Contains("Parts") AndAlso strSidelightComponentParts_Profile.StartsWith("FORGENT") Then 'WTW-1068
                                Paint = 8
                            End If

                            '--------------------------------------------------------------------------------
                            'Remove if not contains Frame or Sash falgged YES
                            If bIsVinyl = False Then
                                ' For wood units, the lead time goes only on assemblies whose
                                ' names contain neither Frame nor Sash. On Panel assemblies it is
                                ' added only when this part is a flat or raised panel, and an
                                ' existing value is kept.
                                If oAssembly.Name.Contains("Frame") = False _
                                        And oAssembly.Name.Contains("Sash") = False _
                                        And (oAssembly.Name.Contains("Panel") = False Or bPanel = True) Then

                                    If oAssembly.Instructions("Leadtime Bradedor Paint Shop") Is Nothing Then
                                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", Paint)
                                    End If
                                End If
                            Else
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Paint Shop", Paint)
                            End If
                            '-----------------------------------------------------------------------------------------

                            'Release Functionality
                            '   If the part is being routed to Bradedor Paint Shop 104 location then they want to add the 2117W - Bradedor 
                            'Paint Release Parts list AA for the attribute and pass the value "Yes"




                            Dim strPaintReleaseAA As String = ""
                            ' Wood units choose the release view by routing name, and vinyl units
                            ' always use the Manawa release. A name not listed leaves the value
                            ' empty, and that empty value is what gets written.
                            If bIsVinyl = False Then
                                Select Case strAssemblyName
                                    Case Is = "Exterior Door Assembly"


                                        If oParentAssembly.Name.Contains("Astragal") = True Then
                                            strPaintReleaseAA = "2102W - Swing Door Astragal Paint Release"
                                        Else
                                            strPaintReleaseAA = "2102W - Swing Door Paint Release"
                                        End If

                                    Case Is = "Double Hung Assembly"
                                        ' An assembly already routed to the double hung loose sash
                                        ' line uses the loose sash release; this is checked before
                                        ' the dev/test K-Kron2 reroute.
                                        If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Double Hung Loose Sash") = True Then
                                            strPaintReleaseAA = "2128W - Double Hung Loose Sash Paint Release"
                                        ElseIf strWoodProductionLine = "Exterior Door Assembly" And _
                                            oParentAssembly.Name = "Frame" And (strProfile.Contains("K-Kron2") Or strProfile.Contains("KP2")) And _
                                            (bIsOnDevServer = True Or bIsOnTestServer = True) Then
                                            strPaintReleaseAA = "2102W - Swing Door Paint Release"
                                        Else
                                            strPaintReleaseAA = "2107W - Double Hung Paint Release"
                                        End If
                                    Case Is = "Sliding Window Assembly"
                                        strPaintReleaseAA = "2132W - Sliding Window Paint Release"
                                    Case Is = "Casement Assembly"
                                        ' The checks run in order: Sash Only, then ultra single
                                        ' box, then French casement or a Push Out model, then the
                                        ' general casement release.
                                        If CasementType = "Sash Only" Then
                                            strPaintReleaseAA = "2165W - Casement Loose Sash Paint Release"

                                        ElseIf bIsUltraSingleBox = True Then
                                            strPaintReleaseAA = "2166W - Casement Ultra Single Box Paint Release"

                                        ElseIf bIsFrenchCasement = True OrElse WindowModel.Contains("Push Out") Then '3/13/2014
                                            strPaintReleaseAA = "2178W - Push Out and French Casement Paint Release"
                                        Else

                                            strPaintReleaseAA = "2122W - Casement Paint Release"
                                        End If
                                    Case Is = "Sliding Patio Door Assembly"
                                        strPaintReleaseAA = "2112W - Sliding Door Paint Release"
                                    Case Is = "MultiSlide Door Assembly"
                                        strPaintReleaseAA = "2114W - Multi Slide Door Paint Release"
                                    Case Is = "Folding Door Assembly"
                                        strPaintReleaseAA = "2113W - Folding Door Paint Release"
                                    Case Is = "VistaLuxe Door Assembly"
                                        strPaintReleaseAA = "2116W - VistaLuxe Door Paint"
                                    Case Is = "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                        ' Rails and stiles use the advance release, as on the
                                        ' VistaLuxe path.
                                        If strPartType = "Rail" Or strPartType = "Stile" Then 'WTW-640
                                            strPaintReleaseAA = "2186W - VistaLuxe Advance Paint Release"
                                        Else
                                            strPaintReleaseAA = "2115W - VistaLuxe Window Paint" 'WTW-643 WTW-640
                                        End If
                                    Case Is = "Swing Door Transom Assembly"
                                        strPaintReleaseAA = "2119W - Swing Door Transom Paint Release"
                                    Case Is = "Bradedor PDL"
                                        strPaintReleaseAA = "2158W - Painted PDL"
                                    Case Is = "Manawa"
                                        strPaintReleaseAA = "2188M - Manawa Paint Release"
                                End Select
                            Else
                                strPaintReleaseAA = "2188M - Manawa Paint Release"

                            End If
                            AddNewAssemblyInstruction(oAssembly, "Paint Releasing View", strPaintReleaseAA)
                        End If

                        'WTW-858
                        '*****Part wich contains the following colors value will be change before <Paint Shop>
                        'change the Return Department before Paintshop - Only those AA "Paint Shop" which NOT contains Must Go to Paint Shop'


                        If oAssembly.Instructions("Paint Shop") Is Nothing Then AddNewAssemblyInstruction(oAssembly, "Paint Shop", "Must Go to Paint Shop")
                        ' For wood units, a parent whose name contains Sash or Panel switches the
                        ' return department to the sash production line; vinyl units always use
                        ' "Manawa".
                        If bIsVinyl = False Then
                            If oParentAssembly.Name.Contains("Sash") = True Or oParentAssembly.Name.Contains("Panel") = True Then
                                strAssemblyName = GetProductionLine_Units_Wood(oWindow, "Sash") 'Output Wrapping-Routing-Sash
                            End If
                        Else
                            strAssemblyName = "Manawa"
                        End If
                        'Make sure all Exterior passage door astragal joined Swing Door Astragals Production Area

                        If CSSharedFunctions.CC_IsExteriorDoor(CType(Common.Windows(0), Window)) And _
                            Not oWindow.SeriesName = "VistaLuxe Collection" AndAlso oPart.Description.Contains("Astragal") Then
                            ' Astragal parts of non-VistaLuxe exterior doors return to the swing
                            ' door astragal area, overriding the lines above.
                            strAssemblyName = "Swing Door Astragals"
                        End If

                        ' The return department is written only when absent, so a department set
                        ' earlier for this part is kept.
                        If oPart.Instructions("Return Department") Is Nothing Then AddNewPartInstruction(oPart, "Return Department", strAssemblyName)
                        'WTW-858
                        '*****Part wich contains the following colors value will be change before "Paint Shop"
                        If oParentAssembly IsNot Nothing Then
                            Dim ParentPartName As String = ""
                            ' When the window's first BOM entry is the "Unit" node, it gets the
                            ' paint shop flag if it has none; the parent assembly gets the same
                            ' flag below.
                            If oWindow.MultiLevelBOM.Count > 0 AndAlso oWindow.MultiLevelBOM(0).Name = "Unit" Then
                                '****String manipulation to match Frame for Sliding Door (0PB5029SF), and (0PB5029SF) and Sash for Multislide Door (0PB5502DK, B5501DK, B5502LK) under the ordered unit with those paint parts (0PB9502F, 0PB9506S).**********
                                ParentPartName = oParentAssembly.Name
                                If ParentPartName.StartsWith("Panel") Then ParentPartName = "Panel"
                                If ParentPartName.Contains("Sash") Then ParentPartName = "Sash"

                                If Not oWindow.MultiLevelBOM(0).Instructions("Paint Shop") Is Nothing Then
                                    If oWindow.MultiLevelBOM(0).Instructions("Paint Shop").Value.Contains(ParentPartName) = False Then
                                    End If
                                Else
                                    If oWindow.MultiLevelBOM(0).Instructions("Paint Shop") Is Nothing Then
                                        AddNewAssemblyInstruction(oWindow.MultiLevelBOM(0), "Paint Shop", "Must Go to Paint Shop")
                                    End If
                                End If

                            End If
                            If oParentAssembly.Instructions("Paint Shop") Is Nothing Then AddNewAssemblyInstruction(oParentAssembly, "Paint Shop", "Must Go to Paint Shop")
                        End If

                        ' The base paint group is built as on the VistaLuxe path. Exterior casing
                        ' profiles 2802 and 2825 instead use Profile followed by the Exterior
                        ' Casing answer of the first window's parent wrapping, when that answer is
                        ' not empty.
                        Dim strPntGrp As String = GetInstructionValues(oPart.Instructions("Profile")) & " " & GetInstructionValues(oPart.Instructions("Part Type"))

                        Select Case profile
                            Case "4194", "4195"
                                Dim strScreenSideCover As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Retractable Screen Side Cover", True)
                                If strScreenSideCover.Length > 0 Then
                                    strPntGrp = strPntGrp & " " & "(" & strScreenSideCover & ")"
                                End If
                            Case "2802", "2825"
                                Dim strExteriorCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                                If strExteriorCasing.Length > 0 Then
                                    strPntGrp = GetInstructionValues(oPart.Instructions("Profile")) & " " & strExteriorCasing
                                End If
                        End Select

                        '----------------------------------------------------------------------
                        '       Workaround for "4T FG Sliding Door-Transom"
                        '       Revision based on PDS Version 9.3
                        '----------------------------------------------------------------------
                        ' Assigning SeriesName to new variable 
                        '----------------------------------------------------------------------
                        Dim strSeriesName_Test As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, CType(oWindow, Window))

                        ' The product name above, the clad profile answer and the three-wide check
                        ' choose between the Prebuild, Prefit and Finished paint groups below.
                        ' Later blocks override groups set by earlier ones.
                        Dim strIsCladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True)
                        Dim bIsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(CType(oWindow, Window))

                        Dim strPaintGroupQuantity2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))

                        ' A zero quantity becomes 1, as on the VistaLuxe path; some head jamb
                        ' parts are also forced to 1 below.
                        If strPaintGroupQuantity2 = Nothing Then strPaintGroupQuantity2 = 1

                        ' This block covers sliding doors and the sliding door transom, for
                        ' exterior-oriented parts only, and groups build-first-frame parts as
                        ' "Prebuild Frame".
                        If (strSeriesName_Test.Contains("SlidingDoor") Or strSeriesName_Test = "Sliding Door Transom") AndAlso GetInstructionValues(oPart.Instructions("Species Orientation")).Contains("Exterior") Then

                            If bBuildFirstFrameBoolean = True Then
                                strPntGrp = "Prebuild Frame"
                                ' With mulls, or for a three-wide non-clad sliding door, the
                                ' parent window instructions node gets "Mull Before Paintshop"
                                ' once. Only the part that first adds it resets a head jamb
                                ' quantity to 1.
                                If Common.Mulls.Count > 0 Or ((strSeriesName_Test.Contains("SlidingDoor") And bIsThreeWide = True And Not (strIsCladProfile = "Yes"))) Then
                                    If Common.MultiLevelBOM.Count > 0 Then
                                        If Common.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                                            If Common.MultiLevelBOM(0).Instructions("Mull Before Paintshop") Is Nothing Then
                                                AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Mull Before Paintshop", "Yes")
                                                If oAssembly.Name.Contains("Jamb") And oPart.Description.Contains("Head") Then
                                                    strPaintGroupQuantity2 = 1
                                                End If

                                            End If
                                        End If
                                    End If

                                Else
                                    ' Radius head and geometric units keep "Prebuild Frame".
                                    ' Frame, jamb, stop and casing assemblies become "Prefit" plus
                                    ' the Part Orientation, so "LeftSide" gives "Prefit LeftSide".
                                    If bIsRadiusedHead = True Or bIsGeometric = True Then
                                    ElseIf oAssembly.Name.Contains("Frame") Or oAssembly.Name.Contains("Jamb") Or oAssembly.Name.Contains("Stop") Or oAssembly.Name.Contains("Casing") Then
                                        strPntGrp = "Prefit" & " " & GetInstructionValues(oPart.Instructions("Part Orientation"))
                                        If oAssembly.Name.Contains("Jamb") And oPart.Description.Contains("Head") Then
                                            strPaintGroupQuantity2 = 1
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        Dim strPartOrientation_Test As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
                        Dim strMilenixDescription_Test As String = oPart.Description

                        Dim strMilenixQuestionProfile_Test = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString


                        ' This block covers swinging doors, for parts whose Species Orientation
                        ' contains Exterior or Interior.
                        If strSeriesName_Test = "Exterior Swinging Door" Or strSeriesName_Test = "Commercial Swinging Door" Then
                            If GetInstructionValues(oPart.Instructions("Species Orientation")).Contains("Exterior") Or GetInstructionValues(oPart.Instructions("Species Orientation")).Contains("Interior") Then

                                If bBuildFirstFrameBoolean = True Then
                                    strPntGrp = "Prebuild Frame"
                                    ' The Mull Before Paintshop rule is the same as in the sliding
                                    ' door block, but here any non-clad swinging door qualifies.
                                    If Common.Mulls.Count > 0 Or (strSeriesName_Test.Contains("Swinging Door") And Not (strIsCladProfile = "Yes")) Then
                                        If Common.MultiLevelBOM.Count > 0 Then
                                            If Common.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                                                If Common.MultiLevelBOM(0).Instructions("Mull Before Paintshop") Is Nothing Then
                                                    AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Mull Before Paintshop", "Yes")
                                                    If oAssembly.Name.Contains("Jamb") And oPart.Description.Contains("Head") Then
                                                        strPaintGroupQuantity2 = 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf bIsRadiusedHead = True Or bIsGeometric = True Then
                                    End If
                                Else
                                    ' Parts that are not build-first-frame in these assemblies get
                                    ' a prefit, mull, astragal, mantel or saddle group, built from
                                    ' the mull layout on the window side given by Part
                                    ' Orientation.
                                    If oAssembly.Name.Contains("Jamb") Or oAssembly.Name.Contains("Extension") _
                                Or oAssembly.Name.Contains("Casing") Or oPart.Description.Contains("Stop") _
                                Or oPart.Description = "Extension Adaptors" Or oAssembly.Name.Contains("Astragal") _
                                Or oAssembly.Name.Contains("Mantel") Or oAssembly.Name.Contains("Saddle") Then

                                        Dim oMulls As New MullList

                                        Dim Mullstrs As String = GetInstructionValues(oAssembly.Instructions("Mull Visual Indicator"))

                                        ' Left, Right, Sill or Bottom, and Head or Top are tested
                                        ' in that order, and the first match selects the window's
                                        ' mulls on that side. Any other orientation leaves the
                                        ' list empty.
                                        If strPartOrientation_Test.Contains("Left") Then
                                            oMulls.AddRange(oWindow.LeftMulls)
                                        ElseIf strPartOrientation_Test.Contains("Right") Then
                                            oMulls.AddRange(oWindow.RightMulls)
                                        ElseIf strPartOrientation_Test.Contains("Sill") Or strPartOrientation_Test.Contains("Bottom") Then
                                            oMulls.AddRange(oWindow.BottomMulls)
                                        ElseIf strPartOrientation_Test.Contains("Head") Or strPartOrientation_Test.Contains("Top") Then
                                            oMulls.AddRange(oWindow.TopMulls)

                                        End If

                                        Dim InstrumentNumbers As String = ""
                                        ' Structural mull visual indicators are joined with " / ",
                                        ' so structural mulls M1 and M2 give "M1 / M2". An empty
                                        ' result means there is no structural mull on that side.
                                        For Each oMull As Mull In oMulls
                                            If oMull.MullType = MullTypes.Structural_mulled Then
                                                If InstrumentNumbers <> "" Then
                                                    InstrumentNumbers = InstrumentNumbers & " / "
                                                End If
                                                InstrumentNumbers = InstrumentNumbers & oMull.VisualIndicator
                                            End If
                                        Next

                                        Dim bFrameIsExist As Boolean = False
                                        Dim bHeadIsExist As Boolean = False

                                        Dim strPartForUnits As String = GetInstructionValues(oPart.Instructions("Part For Units"))
                                        ' Part For Units lists window visual indicators separated
                                        ' by ", ". Each one found among the sub-mull group's
                                        ' windows lets an Exterior Casing part be regrouped.
                                        Dim strWindowNames() As String = Split(strPartForUnits, ", ")
                                        Dim bMullHead As Boolean = False
                                        If oWindow.TopMulls.Count > 0 Then
                                            bMullHead = True
                                        End If

                                        For Each strWindowName As String In strWindowNames

                                            For Each oWindow_loop As AWindow In oSMG.WIDs

                                                If oWindow_loop.VisualIndicator = strWindowName Then
                                                    For Each oBomPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts


                                                        Dim Parttype As String = GetInstructionValues(oPart.Instructions("Part Type"))
                                                        If Parttype = "Exterior Casing" Then ' In 2d sliding door might  that part type will be Exterior casing

                                                            ' A head casing with top mulls becomes "Prebuild
                                                            ' Transom Frame Head"; a LeftSide or RightSide
                                                            ' casing becomes "Prefit LeftSide" or "Prefit
                                                            ' RightSide".
                                                            If strPartOrientation_Test = "Head" Then
                                                                If bMullHead = True Then
                                                                    bHeadIsExist = True
                                                                End If
                                                                If bHeadIsExist = True Then
                                                                    strPntGrp = "Prebuild" & " " & "Transom" & " " & "Frame"
                                                                End If
                                                                If strPartOrientation_Test <> "" Then
                                                                    strPntGrp = strPntGrp & " " & strPartOrientation_Test
                                                                End If
                                                            ElseIf strPartOrientation_Test = "LeftSide" Or strPartOrientation_Test = "RightSide" Then
                                                                bFrameIsExist = True


                                                                If bFrameIsExist = True Then
                                                                    strPntGrp = "Prefit"
                                                                    If strPartOrientation_Test <> "" Then
                                                                        strPntGrp = strPntGrp & " " & strPartOrientation_Test
                                                                    End If
                                                                End If

                                                            End If
                                                        End If

                                                    Next

                                                End If
                                            Next
                                        Next
                                        ' Vertical mull casings are grouped by the mull they
                                        ' cover.
                                        If oAssembly.Name = "Interior Mull Casing" Or oAssembly.Name = "Exterior Mull Casing" Then


                                            Dim strMullOrientation As String = GetInstructionValues(oAssembly.Instructions("Mull Orientation"))

                                            Dim strParttyp As String = GetInstructionValues(oAssembly.Instructions("Part Type"))


                                            If strMullOrientation = "Vertical" Then

                                                ' A "V...:" prefix is stripped, so "V1: A to B"
                                                ' leaves "A to B". The two window names are then
                                                ' matched in the sub-mull group, giving "Prefit Mull
                                                ' A to B" when the assembly's Part Type is a mull
                                                ' casing.
                                                If Mullstrs.StartsWith("V") AndAlso Mullstrs.Contains(":") Then

                                                    Mullstrs = Trim((Split(Mullstrs, ":")(1)))

                                                End If
                                                strWindowNames = Split(Mullstrs, " to ")
                                                For Each strWindowName As String In strWindowNames
                                                    For Each ovistaluxe As AWindow In oSMG.WIDs

                                                        If ovistaluxe.VisualIndicator = strWindowName Then

                                                            For Each oBomPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts

                                                                If strParttyp = "Interior Mull Casing" Or strParttyp = "Exterior Mull Casing" Then
                                                                    strPntGrp = "Prefit" & " " & "Mull" & " " & Mullstrs

                                                                End If

                                                            Next
                                                        End If
                                                    Next


                                                Next
                                            End If

                                        End If


                                        ' For assemblies that are not casings, a head, left or
                                        ' right part with no structural mull becomes Prefit plus
                                        ' orientation plus window indicator, for example "Prefit
                                        ' Head W1". Extension assemblies group by description, and
                                        ' any other case becomes "Prefit Mull" with the mull list,
                                        ' for example "Prefit Mull M1".
                                        If oAssembly.Name.Contains("Casing") = False Then
                                            If strPartOrientation_Test = "Head" And InstrumentNumbers = "" Then
                                                strPntGrp = "Prefit"
                                                If strPartOrientation_Test <> "" Then
                                                    strPntGrp = strPntGrp & " " & strPartOrientation_Test & " " & oWindow.VisualIndicator.ToString
                                                End If

                                            ElseIf strPartOrientation_Test.Contains("Left") And InstrumentNumbers = "" Then
                                                strPntGrp = "Prefit"

                                                If strPartOrientation_Test <> "" Then
                                                    strPntGrp = strPntGrp & " " & strPartOrientation_Test & " " & oWindow.VisualIndicator.ToString
                                                End If

                                            ElseIf strPartOrientation_Test.Contains("Right") And InstrumentNumbers = "" Then
                                                strPntGrp = "Prefit"

                                                If strPartOrientation_Test <> "" Then
                                                    strPntGrp = strPntGrp & " " & strPartOrientation_Test & " " & oWindow.VisualIndicator.ToString
                                                End If

                                            ElseIf oAssembly.Name.Contains("Extension") Then

                                                ' Extension heads join the transom frame; side
                                                ' extensions without a Part Orientation get the
                                                ' window indicator after two spaces.
                                                If oPart.Description.Contains("Head") Then
                                                    strPntGrp = "Prebuild Transom Frame"
                                                ElseIf oPart.Description.Contains("Left") Then
                                                    strPntGrp = "Prefit LeftSide"
                                                    If strPartOrientation_Test = "" Then
                                                        strPntGrp = strPntGrp & "  " & oWindow.VisualIndicator.ToString
                                                    End If

                                                ElseIf oPart.Description.Contains("Right") Then
                                                    strPntGrp = "Prefit RightSide"
                                                    If strPartOrientation_Test = "" Then
                                                        strPntGrp = strPntGrp & "  " & oWindow.VisualIndicator.ToString
                                                    End If
                                                End If

                                            Else
                                                strPntGrp = "Prefit" & " " & "Mull"
                                                If InstrumentNumbers <> "" Then strPntGrp = strPntGrp & " " & InstrumentNumbers
                                            End If
                                        End If

                                        ' The checks below run in this order, and each overrides
                                        ' the group set before it, so an assembly named with both
                                        ' Astragal and Saddle ends with a saddle kit group.
                                        If oAssembly.Name.Contains("Jamb") And oPart.Description.Contains("Head") Then
                                            strPaintGroupQuantity2 = 1
                                        End If
                                        If oAssembly.Name.Contains("Astragal") Then
                                            strPntGrp = "Finished" & " " & "Astragal"
                                        End If

                                        If oAssembly.Name.Contains("Mantel") Then
                                            ' The interior or exterior kit is chosen from the part
                                            ' description.
                                            If strMilenixDescription_Test.Contains("Interior") Then
                                                strPntGrp = "Finished Interior Mantel Kit"
                                            Else
                                                strPntGrp = "Finished Exterior Mantel Kit"
                                            End If

                                        End If

                                        If oAssembly.Name.Contains("Saddle") Then
                                            If strMilenixDescription_Test.Contains("Interior") Then
                                                strPntGrp = "Finished Interior Wood Saddle Kit"
                                            Else
                                                strPntGrp = "Finished Exterior Wood Saddle Kit"
                                            End If

                                        End If

                                    End If
                                End If
                            ElseIf bIsSaddle = True Then
                                ' Saddles whose Species Orientation contains neither Exterior nor
                                ' Interior get the fiberglass saddle group.
                                strPntGrp = "Finished" & " " & "Fiberglass" & " " & "Saddle" 'WTW-1337
                            End If

                        ElseIf strSeriesName_Test.Contains("Transom") Then

                            ' Other transom products, including the sliding door transom that also
                            ' passed the sliding door block, put build-first-frame frame, jamb,
                            ' sill, casing and stop parts in "Prebuild Transom Frame".
                            If bBuildFirstFrameBoolean = True Then
                                If GetInstructionValues(oPart.Instructions("Species Orientation")).Contains("Exterior") Or GetInstructionValues(oPart.Instructions("Species Orientation")).Contains("Interior") Then
                                    If oAssembly.Name.Contains("Frame") Or oAssembly.Name.Contains("Jamb") Or oAssembly.Name.Contains("Sill") Or oAssembly.Name.Contains("Casing") Or oPart.Description.Contains("Stop") Then
                                        strPntGrp = "Prebuild Transom Frame"

                                    End If
                                End If

                            End If
                        End If


                        '*****************************

                        AddNewPartInstruction(oPart, "Paint Group", strPntGrp)

                        ' The group and quantity are written for every part that reached the
                        ' general paint shop path, whichever branch set the group.
                        AddNewPartInstruction(oPart, "Paint Group Quantity", strPaintGroupQuantity2)


                        '********************************************************************
                    End If
                End If
            End If
        Next
' The GoTo jumps for primed latex parts land here: the rest of this assembly's parts are skipped,
' but its children are still processed.
DONT_ADD_1125W_PAINTREQUESTLABEL:

        ' The method recurses depth-first into each child assembly with the same Common and
        ' window. Each child call fetches its own parent and main sub-assembly.
        For Each oAssem As CommonLibrary.MultilevelBom In oAssembly

            Add_1125W_PaintRequestLabel(Common, oWindow, oAssem)

        Next

    End Sub

#End Region

End Class
